' Returns the CCHTaxReturnExportLog_EmailNotificationList result set from an in-memory cache when
' an unexpired entry exists, and otherwise runs the stored procedure and caches the new table. Get
' first drops expired entries from CacheItemList and then takes the one with the latest expiry.
' Only when none remains does it open a Connection, fill a DataTable, cap its rows and add the
' item to the list. The RENNONOR show and hide delegates bracket the work, and Finalise receives
' each query's outcome and start ticks.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports System.Collections.Concurrent

Namespace DAL.Silos.CCHTaxReturnExportLog_EmailNotificationList
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Thread-safe store of cached results shared by every Get call on this instance; Get removes
    ''' expired items from it and adds each successful query result.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "CCHTaxReturnExportLog_EmailNotificationList"

    ''' <summary>
    ''' True only when exactly one cached item has this id, so a missing id and a duplicated one
    ''' both give False.
    ''' </summary>
    Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1)
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function [Get]() As CacheItem
        Dim cacheItem As New CacheItem With {
               .ProcName = "usp_GetCCHTaxReturnExportLog_EmailNotificationList",
               .RootName = "CCHTaxReturnExportLog_EmailNotificationList",
               .RootDisplayName = "CCHTaxReturnExportLog_EmailNotificationList"}
        Dim user As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try


            ' The upper bound is read once, so each item present at the start is taken once and
            ' put back only if it has not expired; for example, three items with one expired leave
            ' two.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next
            ' Takes the entry that expires last; with an empty list, the fresh item built above
            ' stays, with MasterData Nothing.
            For Each itm In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                cacheItem = itm
                Exit For
            Next
            If cacheItem.MasterData Is Nothing Then
                ' The current tick count becomes the id that CacheExists looks up.
                cacheItem.CacheItemID = Date.Now.Ticks
                cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetCCHTaxReturnExportLog_EmailNotificationList)
                cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetCCHTaxReturnExportLog_EmailNotificationList)
                cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetCCHTaxReturnExportLog_EmailNotificationList)
                Dim conn = New Connection()
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                Dim sw = Date.Now.Ticks

                cacheItem.Parameters = cacheItem.SQLParameters
                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlCommand() With {.Connection = conn.Conn,
                                                          .CommandType = CommandType.StoredProcedure,
                                                          .CommandTimeout = cacheItem.QueryTimeout,
                                                          .CommandText = cacheItem.ProcName}
                    cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                    da.SelectCommand = cmd

                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    Dim numrows As Integer = dt.Rows.Count
                    ' MaxRows is nullable: with no value the comparison yields Nothing and no rows
                    ' are cut; with 1200 rows and MaxRows 1000, only the first 1000 are kept and
                    ' IsMaxRows is set.
                    If numrows > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        dt = dt.AsEnumerable().Take(cacheItem.MaxRows.Value).CopyToDataTable()
                    End If

                    cacheItem.MasterData = dt
                    ' Only a filled table reaches the cache; a failure before this line leaves the
                    ' list unchanged.
                    CacheItemList.Add(cacheItem)
                    cacheItem.Finalise(user, sw)
                Catch sqlex As SqlException
                    cacheItem.Finalise(user, sw, sqlex:=sqlex)
                Catch ex As Exception
                    cacheItem.Finalise(user, sw, ex:=ex)
                Finally
                    If conn IsNot Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                    da.Dispose()
                End Try
                ' A failed query returns at once and skips the max-rows handler.
                If Not cacheItem.Success Then
                    Return cacheItem
                End If
            End If
            ' Runs for cache hits as well as fresh queries.
            If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

            Return cacheItem
        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try
    End Function
End Class
End Namespace
