' Serves TeamHoliday_List results from an in-memory cache keyed by holiday year and location,
' running usp_GetTeamHoliday_List only when no cached entry fits. Get sweeps expired entries out
' of CacheItemList, then scans the rest newest-expiry first for matching keys. On a miss it fills
' a DataTable from the proc, caps it at the configured row limit and caches the item before
' finalising it.
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TeamHoliday_List
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    Public Sub New(appDbCredentials As AppDBCredentials)

        _appDbCredentials = appDbCredentials

    End Sub

    ''' <summary>
    ''' Shared by every Get call on this instance; a BlockingCollection is backed by a
    ''' ConcurrentQueue by default, so TryTake removes the oldest entry and Add appends at the end.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TeamHoliday_List"


    ''' <summary>
    ''' True only when exactly one cached entry carries this id; ids come from DateTime.Now.Ticks
    ''' when an entry is filled.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Function [Get](Optional HolidayYear As Integer? = Nothing, Optional LocationID As Integer? = Nothing) As CacheItem

        Dim CachedResult As New CacheItem(HolidayYear, LocationID)
        CachedResult.ProcName = "usp_GetTeamHoliday_List"
        CachedResult.RootName = "TeamHoliday_List"
        CachedResult.RootDisplayName = "TeamHoliday_List"
        Dim errMessage As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now

        Try
            'First things first, flush away any expired Cache items
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' The For bound is read once, so each entry present at the start is taken once and
                ' put back only while unexpired: three entries with one expired leave two, still
                ' in their former order.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' First check for an unexpired Master Data table
            For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                ' A truncated table may lack rows the request needs, so such an entry is reused
                ' only when both year and location match exactly.
                If item.IsMaxRows Then
                    'Look for a match on ID
                    If Not GeneralHelpers.ExactMatch(item.HolidayYear, HolidayYear) OrElse
                        Not GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then
                        Continue For
                    End If
                    CachedResult = item
                    Exit For
                End If

                'If we reach here then we should be looking for a matching row on pk in the master data. (NB ExactMatch takes into account unspecified ids (=-1)
                'and Nothing values.
                If GeneralHelpers.ExactMatch(item.HolidayYear, HolidayYear) AndAlso
                    GeneralHelpers.ExactMatch(item.LocationID, LocationID) Then
                    CachedResult = item
                    Exit For
                End If
            Next

            If CachedResult.MasterData Is Nothing Then

                CachedResult.CacheItemID = DateTime.Now.Ticks
                CachedResult.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTeamHoliday_List)
                CachedResult.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTeamHoliday_List)
                CachedResult.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTeamHoliday_List)

                Dim conn As New Connection, cmd As SqlCommand, da As New SqlDataAdapter, dt As New DataTable
                Dim query_start_time As Long = DateTime.Now.Ticks
                ' SQLParameters builds new SqlParameter objects on each read, so the set kept in
                ' Parameters and the set added to the command below are distinct, as one
                ' SqlParameter cannot sit in two collections.
                CachedResult.Parameters = CachedResult.SQLParameters
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke
                    If Not conn.OpenConn(Me._appDbCredentials.Server, Me._appDbCredentials.Database, Me._appDbCredentials.UserName, Me._appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If

                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = CachedResult.QueryTimeout,
                        .CommandText = CachedResult.ProcName
                                                        }

                    cmd.Parameters.AddRange(CachedResult.SQLParameters.ToArray)

                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    'Get the maxrow count if appropriate for this region
                    If dt.Rows.Count > CachedResult.MaxRows Then
                        ' Rows past MaxRows are dropped: with MaxRows 500 and 620 rows returned,
                        ' the table keeps the first 500 and IsMaxRows is set, while exactly 500
                        ' rows leave it unflagged.
                        CachedResult.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(CachedResult.MaxRows).CopyToDataTable
                    End If

                    CachedResult.MasterData = dt

                    'Add the cache entry
                    CacheItemList.Add(CachedResult)
                    ' The entry joined the cache just above, ahead of Finalise; a failure anywhere
                    ' earlier in this Try skips the Add, so failed loads are never cached.
                    CachedResult.Finalise(errMessage, query_start_time)

                Catch sqlEx As SqlException
                    CachedResult.Finalise(errMessage, query_start_time, Nothing, Nothing, sqlEx)
                Catch ex As Exception
                    CachedResult.Finalise(errMessage, query_start_time, Nothing, ex)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' Failed loads return here without firing the max-rows hook; the outer Finally
                ' still hides the hourglass.
                If Not CachedResult.Success Then Return CachedResult

            End If
            If CachedResult.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(CachedResult)
            Return CachedResult
        Finally
            RENNONOR.HideDALHourGlass?.Invoke
        End Try
    End Function

End Class
End Namespace
