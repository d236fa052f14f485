' Serves TaxTrip_CodeGen rows for a TaxReturnID from an in-memory list of cached results, and
' reads from the database through usp_GetTaxTrip_CodeGen only when no unexpired entry matches. Get
' first sweeps out expired entries, then looks for a match with the latest expiry first; failing
' that, it fills a new entry, caps it at the configured row limit and adds it to the list. The
' chosen entry is then passed to ApplyLinq with the spouse and taxpayer flags, so callers get a
' derived item rather than the cached one. All calls on one instance share the list.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent

Namespace DAL.Silos.TaxTrip_CodeGen

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        '' Holds the data for each cache object

        Friend Property CacheItemList As BlockingCollection(Of CacheItem)

        '' holds the name of the cache - must be unique for each DAL

        Friend Property CacheName As String

        ''' <summary>
        ''' True only when exactly one cached item has this ID; no match and duplicate IDs both give
        ''' False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList
                        Where item.CacheItemID = id
                ).Count = 1
            End Get
        End Property

        Public Sub New(
                appDbCredentials As AppDBCredentials)
            CacheItemList = New BlockingCollection(Of CacheItem)
            CacheName = "TaxTrip_CodeGen"

            _appDbCredentials = appDbCredentials

        End Sub

        Public Function [Get](
                Optional TaxReturnID As Integer? = Nothing,
                Optional IsSpouse As Boolean = False,
                Optional IsTaxPayer As Boolean = False) As CacheItem
            Dim cResult As CacheItem = Nothing
            Dim cCache As New CacheItem(TaxReturnID)

            With cCache
                .ProcName = "usp_GetTaxTrip_CodeGen"
                .RootName = "TaxTrip_CodeGen"
                .RootDisplayName = "TaxTrip_CodeGen"
            End With

            Dim WebUser As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try ' Finally ...

                ' Clear expired caches

                For n = 1 To CacheItemList.Count
                    ' The count is read once when the loop starts, so each item present then is
                    ' taken one time. Unexpired items are put back and expired ones are dropped.
                    Dim taken As CacheItem = Nothing
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
                Next

                ' If there is a cache pull the latest one

                For Each cache As CacheItem In CacheItemList.
                                OrderByDescending(Function(item) item.ExpiryDateTime)
                    ' Both branches take the first item whose TaxReturnID matches exactly, where a
                    ' Nothing ID matches only Nothing. A capped item is reused as it stands,
                    ' without a new query.
                    If cache.IsMaxRows Then
                        If Not GeneralHelpers.ExactMatch(cache.TaxReturnID, TaxReturnID) Then
                            Continue For
                        End If
                        cCache = cache
                        Exit For
                    Else
                        If GeneralHelpers.ExactMatch(cache.TaxReturnID, TaxReturnID) Then
                            cCache = cache
                            Exit For
                        End If
                    End If
                Next

                ' Perform the action

                If cCache.MasterData Is Nothing Then

                    ' No cache just result

                    With cCache
                        ' Reached only when no cached item matched, so cCache is still the new
                        ' item. Its ticks value becomes CacheItemID, and the timeout, expiry and
                        ' row limit come from per-procedure settings.
                        .CacheItemID = Date.Now.Ticks
                        .QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxTrip_CodeGen)
                        .CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxTrip_CodeGen)
                        .MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxTrip_CodeGen)
                    End With

                    Dim Conn As New Connection
                    Dim cmd As SqlCommand
                    Dim dad As New SqlDataAdapter
                    Dim dt As New DataTable
                    Dim start As Long = Date.Now.Ticks

                    cCache.Parameters = cCache.SQLParameters

                    Try ' Finally ...

                        RENNONOR.ShowDALHourGlass?.Invoke()

                        ' Parametised Populate

                        If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                            Throw New Exception(Conn.ConnectionError)
                        End If

                        cmd = New SqlCommand With {
                            .Connection = Conn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = cCache.QueryTimeout,
                            .CommandText = cCache.ProcName
                        }

                        cmd.Parameters.AddRange(cCache.SQLParameters.ToArray)
                        dad.SelectCommand = cmd
                        dt.BeginLoadData()
                        dad.Fill(dt)
                        dt.EndLoadData()

                        Dim returnedRows = dt.Rows.Count

                        ' Rows past MaxRows are cut and the item is flagged; for example, 620 rows
                        ' with MaxRows 500 keep the first 500. When MaxRows has no value, the
                        ' lifted comparison is not True and nothing is cut.
                        If returnedRows > cCache.MaxRows Then
                            cCache.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(cCache.MaxRows.Value).CopyToDataTable
                        End If

                        cCache.MasterData = dt

                        ' The item joins the list only after a successful fill, so a failed query
                        ' is not cached and the next call queries again.
                        CacheItemList.Add(cCache)

                        cCache.Finalise(WebUser, start, Nothing, Nothing, Nothing, False)

                    Catch ex As SqlException
                        cCache.Finalise(WebUser, start, Nothing, Nothing, ex, False)

                    Catch ex As Exception
                        cCache.Finalise(WebUser, start, Nothing, ex, Nothing, False)

                    Finally
                        If Conn IsNot Nothing Then
                            Conn.CloseConn()
                        End If
                        Conn.Dispose()
                        dad.Dispose()

                    End Try

                    ' On failure the unfiltered item is returned, with the exception already
                    ' passed to Finalise, and ApplyLinq is skipped.
                    If cCache.Success = False Then
                        Return cCache
                    End If
                End If

                If cCache.IsMaxRows Then
                    RENNONOR.HandleDALIsMaxRows?.Invoke(cCache)
                End If
                cResult = cCache.ApplyLinq(IsSpouse, IsTaxPayer)

            Finally

                ' Runs on every exit, including a cache hit where the hourglass was never shown,
                ' and the early return after a failure.
                RENNONOR.HideDALHourGlass?.Invoke()

            End Try

            Return cResult

        End Function

    End Class

End Namespace
