' Fetches the tax return type caption list from a stored procedure that takes no parameters, and
' keeps the result rows in an in-memory cache with an expiry time. Get first drops expired
' entries, then reuses the entry with the latest expiry if one is left. Otherwise it opens a
' connection, fills a table, cuts it to the configured row limit, caches it and finalises it with
' the timing and any error. The hourglass and max-rows handlers are optional delegates on
' RENNONOR, and each is invoked only when set.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturnTypeCaption_List
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Cached results for this silo; Get both evicts and adds entries here, and each successful
    ''' fetch adds one.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturnTypeCaption_List"

    ''' <summary>
    ''' True only when exactly one cached entry carries the id; no match or a duplicate id both give
    ''' False.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Returns a cached entry when one is still live, otherwise queries the database; a failed
    ''' query returns the unfinished item without caching it.
    ''' </summary>
    Public Function [Get]() As CacheItem

        Dim resultItem As New CacheItem
        resultItem.ProcName = "usp_GetTaxReturnTypeCaption_List"

        resultItem.RootName = "TaxReturnTypeCaption_List"
        resultItem.RootDisplayName = "TaxReturnTypeCaption_List"

        Dim strSecureName As String = Nothing

        ' Set the last activity date
        RENNONOR.LastActivityDateTime = DateTime.Now

        Try

            'Expire any cache entries that exceeded their lifetime
            For n = 1 To CacheItemList.Count
                ' The loop count is taken once at the start, so each entry present then is taken
                ' once. Live entries go back to the end of the queue and expired ones are dropped,
                ' e.g. 3 entries with one expired leave 2.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Get (if available) the latest, non-expired cache entry for the filters provided
            For Each item In CacheItemList.OrderByDescending(Function(x) x.ExpiryDateTime)
                ' There are no filters, so the first entry in descending expiry order, the one
                ' that lives longest, is always the match.
                resultItem = item
                Exit For
            Next

            ' MasterData is still Nothing only when the loop found no entry and resultItem is the
            ' fresh item built above.
            If resultItem.MasterData Is Nothing Then

                ' The current tick count becomes the entry's id, which the CacheExists indexer
                ' looks up.
                resultItem.CacheItemID = DateTime.Now.Ticks
                resultItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturnTypeCaption_List)
                resultItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturnTypeCaption_List)
                resultItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturnTypeCaption_List)
                Dim dbFramework As New Framework.Connection
                Dim dbCommand As SqlCommand
                Dim dataAdapter As New SqlDataAdapter
                Dim resultTable As New DataTable
                Dim startTicks As Long = DateTime.Now.Ticks
                ' SQLParameters builds a new empty list each time it is read, so this and the
                ' AddRange below each get their own list.
                resultItem.Parameters = resultItem.SQLParameters

                Try
                    ' Show the HourGlass (if configured to do so)
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' Execute the SP
                    If Not dbFramework.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database,
                                            _appDbCredentials.UserName,
                                            _appDbCredentials.Password) Then

                        ' A failed open becomes a general exception carrying ConnectionError,
                        ' handled by the second Catch below.
                        Throw New Exception(dbFramework.ConnectionError)
                    End If

                    dbCommand = New SqlCommand With {
                        .Connection = dbFramework.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = resultItem.QueryTimeout,
                        .CommandText = resultItem.ProcName
                    }
                    dbCommand.Parameters.AddRange(resultItem.SQLParameters.ToArray)
                    dataAdapter.SelectCommand = dbCommand
                    resultTable.BeginLoadData()
                    dataAdapter.Fill(resultTable)
                    resultTable.EndLoadData()

                    Dim count As Integer = resultTable.Rows.Count
                    ' The table is cut only when it exceeds the limit, e.g. MaxRows 500 and 520
                    ' rows keeps the first 500 and flags IsMaxRows, while exactly 500 rows stays
                    ' unflagged.
                    If count > resultItem.MaxRows Then
                        resultItem.IsMaxRows = True
                        resultTable = resultTable.AsEnumerable.Take(resultItem.MaxRows).CopyToDataTable
                    End If
                    resultItem.MasterData = resultTable
                    ' The entry is cached before Finalise runs; an exception thrown before this
                    ' line leaves the cache unchanged.
                    CacheItemList.Add(resultItem)

                    resultItem.Finalise(strSecureName, startTicks, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors go in Finalise's fifth argument; other errors go in the fourth,
                    ' below.
                    resultItem.Finalise(strSecureName, startTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    resultItem.Finalise(strSecureName, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Runs whether or not the query succeeded, so the connection is closed on
                    ' every path.
                    dbFramework?.CloseConn()
                    dbFramework.Dispose()
                    dataAdapter.Dispose()
                End Try

                ' A failure returns here, before the max-rows handler is invoked.
                If Not resultItem.Success Then Return resultItem
            End If

            If resultItem.IsMaxRows Then
                ' IsMaxRows is stored on the cached entry, so the handler also fires when a
                ' truncated entry is served from the cache.
                RENNONOR.HandleDALIsMaxRows?.Invoke(resultItem)
            End If
            Return resultItem
        Finally
            ' Hide the HourGlass (if configured to do so)
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try


    End Function

End Class
End Namespace
