Imports System.Collections.Concurrent
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxProperty_GridList
Public Class API
    ReadOnly _appDbCredentials As AppDBCredentials 'needs to be provided when this object is instantiated

    '***************************************************************************************
    'This API represents the DAL for the collection. It contains a collection of SimpleL cache
    'items and standard procedures to populate and access the cache
    '***************************************************************************************
    '
    '**********************************************************************************************
    'TaxProperty_GridList Collection - each time a different table or SP is need to populate the list
    'an instance of the collection is added to the collections tables.  Each collection represents
    'a discrete unit of cached data
    '**********************************************************************************************
    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxProperty_GridList"
    ''' <summary>
    ''' Does this cache exist?
    ''' </summary>
    ''' <param name="id"></param>
    ''' <returns></returns>
    Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached item has this ID. No match and duplicate IDs both
            ' give False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Return an existing or get a new cache item containing the requested data
    ''' </summary>
    ''' <param name="TaxReturnID"></param>
    ''' <returns></returns>
    Public Overloads Function [Get](Optional TaxReturnID As Integer? = Nothing) As CacheItem
        ' Starts as an empty item holding the request value. It is replaced below if a cached item
        ' matches, so MasterData stays Nothing only when nothing matched.
        Dim cacheItem As New CacheItem(TaxReturnID)
        With cacheItem
            .ProcName = "usp_GetTaxProperty_GridList"
            .RootName = "TaxProperty_GridList"
            .RootDisplayName = "TaxProperty_GridList"
        End With
        Dim userName As String = Nothing
        LastActivityDateTime = Date.Now
        Try

            '##################################################################################################
            'remove any cache items that must be refreshed (i.e. timeout has expired)
            '##################################################################################################
            For n = 1 To CacheItemList.Count
                ' Only items expiring after now are put back, so an item whose ExpiryDateTime
                ' equals the current time counts as expired.
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next
            '##################################################################################################
            'does a cache item for the requested data exist?
            '##################################################################################################
            For Each item As CacheItem In CacheItemList.OrderByDescending(Function(ci) ci.ExpiryDateTime)
                ' Items are walked latest expiry first, so the first match wins. Truncated and
                ' full items are matched by the same exact TaxReturnID test here.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        cacheItem = item
                        Exit For
                    Else
                        'this cache item was earlier truncated by MaxRows (i.e. more rows available than displayed)
                        'but does not satisfy the present request, so it cannot be used - need a fresh query
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        'the entire data set (as filtered by the SP parameters) was retrieved on an earlier call
                        'this cached data set therefore satisfies this call
                        cacheItem = item
                        Exit For
                    Else
                        'this cache item was retrieved with different seach parameters and therefore
                        'does not satisfy the requirements of this call - need a fresh query
                    End If
                End If
            Next

            ' Nothing here means no cached item matched and a database query is needed.
            If cacheItem.MasterData Is Nothing Then
                'The requested data isn't cached or it isn't fully cached.
                'We need to get a fresh (full) data set from the db for this cache item.

                With cacheItem
                    ' Ticks are 100-nanosecond units, so the ID is a time-derived number and not a
                    ' sequence.
                    .CacheItemID = Date.Now.Ticks 'create a new cacheitemid to uniquely identify this data set
                    ' The timeout, expiry and row cap are all read from DataLayer using the same
                    ' key.
                    .QueryTimeout = DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxProperty_GridList)
                    .CacheExpiryMins = DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxProperty_GridList)
                    .MaxRows = DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxProperty_GridList)
                End With

                Dim conn As New Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable

                Dim dbAccessStart As Long = Date.Now.Ticks
                ' SQLParameters builds a new list on every read, so the copy kept here and the one
                ' added to the command at 119 are separate lists.
                cacheItem.Parameters = cacheItem.SQLParameters

                'Execute
                Try
                    RENNONOR.ShowDALHourGlass?.Invoke
                    ' OpenConn reports failure by returning False. The text in ConnectionError
                    ' then reaches Finalise through the generic Exception catch.
                    If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(conn.ConnectionError)
                    End If
                    cmd = New SqlCommand With {
                        .Connection = conn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = cacheItem.QueryTimeout,
                        .CommandText = cacheItem.ProcName
                    }
                    cmd.Parameters.AddRange(cacheItem.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    ' BeginLoadData suspends notifications, index upkeep and constraints while
                    ' Fill runs. EndLoadData turns them back on.
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    'handle MaxRows limit breach and remove unwanted rows if necessary
                    Dim masterCount As Integer = dt.Rows.Count
                    ' Example: with MaxRows 500 and 612 rows returned, the first 500 rows in
                    ' procedure order are kept and IsMaxRows is set. With MaxRows 0 and any rows,
                    ' CopyToDataTable on an empty sequence throws and the item fails through the
                    ' generic catch.
                    If masterCount > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable()
                    End If
                    cacheItem.MasterData = dt

                    ' This line is reached only after a successful fill and trim, so a load that
                    ' throws is never added to the cache.
                    CacheItemList.Add(cacheItem) 'add this lot to the cache
                    cacheItem.Finalise(userName, dbAccessStart, Nothing, Nothing, Nothing, False)
                Catch ex_sql As SqlException
                    cacheItem.Finalise(userName, dbAccessStart, Nothing, Nothing, ex_sql, False)
                Catch ex As Exception
                    cacheItem.Finalise(userName, dbAccessStart, Nothing, ex, Nothing, False)
                Finally
                    conn?.CloseConn()
                    conn.Dispose()
                    da.Dispose()
                End Try

                ' A failed item returns here, before the MaxRows handler runs.
                If Not cacheItem.Success Then Return cacheItem
            End If

            ' This runs on cache hits as well, so the handler fires every time a truncated item is
            ' served.
            If cacheItem.IsMaxRows Then HandleDALIsMaxRows?.Invoke(cacheItem)
            Return cacheItem 'return the cache item that was previously retrieved from cache

        Finally
            ' Runs on every exit, including a cache hit where the hourglass was never shown at
            ' 109.
            HideDALHourGlass?.Invoke
        End Try
    End Function
End Class
End Namespace
