' Loads the non-US tax dividend list for a tax return from a stored procedure and keeps the
' results in an in-memory cache that serves every call on the same API instance. Get first drops
' expired items from CacheItemList. It then looks for a held item whose TaxReturnID matches the
' request. Only when none matches does it open a connection, fill a DataTable, trim it to the
' configured row cap and add the new item to the cache. The default CacheExists property lets
' callers ask whether an item with a given CacheItemID is still held.
Imports System.ComponentModel
Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.GeneralHelpers
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxDividend_NonUSList
Public Class API

#Region "Declarations"
    ''' <summary>
    ''' Passed to OpenConn on every cache miss; set once by the constructor and never changed.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
#End Region

#Region "Constructors"
    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        MyBase.New()
        _appDbCredentials = appDbCredentials
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Every item here already has MasterData set, because Add runs only after a load succeeds. A
    ''' BlockingCollection lets TryTake and Add be called from several threads.
    ''' </summary>
    Friend Property CacheItemList As BlockingCollection(Of TaxDividend_NonUSList.CacheItem) = New BlockingCollection(Of TaxDividend_NonUSList.CacheItem)
    Friend Property CacheName As String = "TaxDividend_NonUSList"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one held item has this ID; no match, or several items sharing
            ' the same tick-based ID, gives False.
            Return CacheItemList.Where(Function(item As TaxDividend_NonUSList.CacheItem) item.CacheItemID = id).Count = 1
        End Get
    End Property
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Returns a cached or freshly loaded item for TaxReturnID; on a failed load the returned item
    ''' has Success False and is not cached.
    ''' </summary>
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing) As TaxDividend_NonUSList.CacheItem

        ' Stays the result when no cached item matches; its MasterData check below then sends it
        ' to the database.
        Dim currentCacheItem As New TaxDividend_NonUSList.CacheItem(TaxReturnID)
        currentCacheItem.ProcName = "usp_GetTaxDividend_NonUSList"
        currentCacheItem.RootName = "TaxDividend_NonUSList"
        currentCacheItem.RootDisplayName = "TaxDividend_NonUSList"
        Dim user As String = Nothing

        'Executes the get...
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try

            'Refreshes the cache item data...
            For n = 1 To CacheItemList.Count
                Dim taken As TaxDividend_NonUSList.CacheItem = Nothing
                ' The default BlockingCollection is backed by a ConcurrentQueue, so TryTake
                ' removes from the front and Add appends to the back. Taking Count items visits
                ' each held item once, and an expired item is simply not put back: with 3 items
                ' and one expired, the other two remain.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            'Gets a reference to the cache item...
            For Each item In CacheItemList.OrderByDescending(Function(cacheItem As TaxDividend_NonUSList.CacheItem) cacheItem.ExpiryDateTime)

                'Checks if the cache is populated with max rows...
                If item.IsMaxRows Then
                    ' Items are scanned latest expiry first, so when several share a TaxReturnID
                    ' the one loaded most recently wins; a truncated item is reused on the same
                    ' match as a full one.
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        currentCacheItem = item
                        Exit For
                    Else
                        Continue For
                    End If
                End If

                'Checks if the cache is populated with all rows...
                If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                    currentCacheItem = item
                    Exit For
                End If
            Next

            'Checks if the item is not already in the cache...
            If currentCacheItem.MasterData Is Nothing Then 'Item doesn't exist...

                'Populates the cache item object...
                currentCacheItem.CacheItemID = DateTime.Now.Ticks
                ' CacheItemID above comes from the current ticks, for CacheExists; timeout, cache
                ' lifetime and row cap are read for this procedure on each miss.
                currentCacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxDividend_NonUSList)
                currentCacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxDividend_NonUSList)
                currentCacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxDividend_NonUSList)
                Dim connection As New Framework.Connection
                Dim command As SqlCommand
                Dim adapter As New SqlDataAdapter
                Dim dataTable As New DataTable
                Dim debugStartTicks As Long = DateTime.Now.Ticks

                'Gets the parameters...
                currentCacheItem.Parameters = currentCacheItem.SQLParameters

                'Gets the data...
                Try

                    'Pops the hourglass...
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    'Opens the connection...
                    If Not connection.OpenConn(_appDbCredentials.Server, _
                                               _appDbCredentials.Database, _
                                               _appDbCredentials.UserName, _
                                               _appDbCredentials.Password) Then
                        ' Turns a failed open into an exception, so the general Catch records
                        ' ConnectionError through Finalise.
                        Throw New Exception(connection.ConnectionError)
                    End If

                    'Gets the command...
                    command = New SqlCommand With {.Connection = connection.Conn,
                                                   .CommandType = CommandType.StoredProcedure,
                                                   .CommandTimeout = currentCacheItem.QueryTimeout,
                                                   .CommandText = currentCacheItem.ProcName}
                    ' SQLParameters builds a new list on each read, so this list is separate from
                    ' the one stored in Parameters above.
                    command.Parameters.AddRange(currentCacheItem.SQLParameters.ToArray)

                    'Execute the command...
                    adapter.SelectCommand = command
                    ' BeginLoadData suspends notifications, index upkeep and constraints while
                    ' Fill runs; EndLoadData restores them.
                    dataTable.BeginLoadData()
                    adapter.Fill(dataTable)
                    dataTable.EndLoadData()

                    'Checks for max rows returned...
                    If dataTable.Rows.Count > currentCacheItem.MaxRows Then
                        ' MaxRows is nullable: with no value the comparison is not True and
                        ' nothing is trimmed. With MaxRows 500 and 620 rows returned, IsMaxRows is
                        ' set and only the first 500 rows are kept.
                        currentCacheItem.IsMaxRows = True
                        dataTable = (From row As DataRow In dataTable.AsEnumerable Take currentCacheItem.MaxRows.Value).CopyToDataTable
                    End If

                    'Caches the return values...
                    currentCacheItem.MasterData = dataTable
                    ' Cached only after Fill and trimming succeed, so an exception before this
                    ' point leaves the item out of the cache.
                    CacheItemList.Add(currentCacheItem)

                    'Logs the data retrieval...
                    currentCacheItem.Finalise(user, debugStartTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlException

                    'Logs the data retrieval exception...
                    currentCacheItem.Finalise(user, debugStartTicks, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    'Logs the data retrieval exception...
                    currentCacheItem.Finalise(user, debugStartTicks, Nothing, ex, Nothing, False)

                Finally

                    'Release the resources...
                    If Not connection Is Nothing Then connection.CloseConn()
                    ' Runs in Finally, so the connection and adapter are released whether the load
                    ' succeeded or threw.
                    connection.Dispose()
                    adapter.Dispose()

                End Try

                'Handles failure...
                If currentCacheItem.Success = False Then Return currentCacheItem

            End If

            'Checks for max rows returned...
            If currentCacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(currentCacheItem)

            'Returns the cache item...
            Return currentCacheItem

        Finally

            ' Runs on every exit, cache hits included, where ShowDALHourGlass was not invoked.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

#End Region

End Class
End Namespace
