' Serves TaxInterest_CodeGen rows for a tax return by running a stored procedure and keeping
' results in an in-memory cache. Get first drops expired entries, then reuses the newest entry
' whose TaxReturnID exactly matches. On a miss it opens a connection, fills a table, cuts it to
' the configured MaxRows, caches it and finalises it. Every successful path returns a clone
' filtered by IsActive. The hourglass hide callback runs on every exit, but the show callback runs
' only on a miss.
Imports System.Collections.Concurrent
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxInterest_CodeGen
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Shared by all Get calls on this instance. CacheExpiry code elsewhere clears it, which forces
    ''' the next Get to reload.
    ''' </summary>
    Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxInterest_CodeGen"
    ''' <summary>
    ''' True only when exactly one entry has the ID, so zero or duplicate matches both give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' If IsActive is omitted it defaults to False, and ApplyLinq then keeps every row.
    ''' </summary>
    Public Function [Get](
        Optional TaxReturnID As Integer? = Nothing,
        Optional IsActive As Boolean = Nothing
    ) As CacheItem
        ' A new item has no MasterData, and that null is how a cache miss is detected later.
        Dim item As New CacheItem(TaxReturnID)
        item.ProcName = "usp_GetTaxInterest_CodeGen"
        item.RootName = "TaxInterest_CodeGen"
        item.RootDisplayName = "TaxInterest_CodeGen"
        Dim ErrMessage As String = Nothing
        RENNONOR.LastActivityDateTime = Date.Now
        Try
            'Purge this item's cache of expired cache entries - cache items that have exceeded their expiry time
            For n = 1 To Me.CacheItemList.Count
                'Remove cache items that have expired
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            ' Newest expiry is checked first, so the latest load wins. Both branches pick the
            ' first entry whose TaxReturnID passes ExactMatch.
            For Each cachItem In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                If cachItem.IsMaxRows Then
                    If Not GeneralHelpers.ExactMatch(cachItem.TaxReturnID, TaxReturnID) Then
                        Continue For
                    Else
                        item = cachItem
                        Exit For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(cachItem.TaxReturnID, TaxReturnID) Then
                        item = cachItem
                        Exit For
                    End If
                End If
            Next

            If item.MasterData Is Nothing Then

                'If no cached item matches then get the master data from the database
                item.CacheItemID = Date.Now.Ticks
                ' Timeout, cache lifetime and row cap are looked up per procedure, not hard-coded.
                item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxInterest_CodeGen)
                item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxInterest_CodeGen)
                item.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxInterest_CodeGen)

                Dim mySQLConn As New Connection()

                Dim mySQLCmd As SqlCommand
                Dim mySQLAdapter As New SqlDataAdapter
                Dim myDataTable As New DataTable
                Dim startTime As Long = Date.Now.Ticks

                item.Parameters = item.SQLParameters

                Try
                    'Open the database connection and set command with the configured timeout
                    RENNONOR.ShowDALHourGlass?.Invoke()
                    ' A failed open becomes an exception carrying the connection error. The
                    ' general Catch below then passes it to Finalise.
                    If Not mySQLConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(mySQLConn.ConnectionError)
                    End If
                    mySQLCmd = New SqlCommand() With {
                        .Connection = mySQLConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = item.QueryTimeout,
                        .CommandText = item.ProcName}

                    ' A second fresh list is built here, because item.Parameters already holds the
                    ' first one and a SqlParameter can belong to only one command.
                    mySQLCmd.Parameters.AddRange(item.SQLParameters.ToArray)
                    mySQLAdapter.SelectCommand = mySQLCmd

                    'Execute against the database
                    myDataTable.BeginLoadData()
                    mySQLAdapter.Fill(myDataTable)
                    myDataTable.EndLoadData()

                    ' With MaxRows 500 and 620 rows returned, IsMaxRows becomes True and only the
                    ' first 500 rows are kept. If MaxRows has no value, the nullable comparison is
                    ' not True and nothing is cut.
                    If myDataTable.Rows.Count > item.MaxRows Then
                        item.IsMaxRows = True
                        myDataTable = myDataTable.AsEnumerable.Take(item.MaxRows.Value).CopyToDataTable
                    End If

                    'Store masterdata in the object
                    item.MasterData = myDataTable

                    'Add item to cache upon successful data retrieval from database
                    'Assume that its ok to put the object in the cache as its data is classified as reference data

                    CacheItemList.Add(item)
                    ' The item is added to the cache before Finalise runs, and only after a
                    ' successful fill.
                    item.Finalise(ErrMessage, startTime, Nothing, Nothing, Nothing, False)

                Catch ex As SqlException
                    ' SQL errors go in a different Finalise argument than other errors. In both
                    ' cases the item was never added to the cache.
                    item.Finalise(ErrMessage, startTime, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    item.Finalise(ErrMessage, startTime, Nothing, ex, Nothing, False)
                Finally
                    ' The connection is closed and disposed whether the query succeeded or failed.
                    If mySQLConn IsNot Nothing Then
                        mySQLConn.CloseConn()
                    End If
                    mySQLConn.Dispose()
                    mySQLAdapter.Dispose()
                End Try

                ' A failed load returns the unfiltered item with its error state, and skips
                ' ApplyLinq.
                If item.Success = False Then
                    Return item
                End If

            End If

            ' This callback fires for truncated results whether they came from the cache or were
            ' just loaded.
            If item.IsMaxRows Then
                RENNONOR.HandleDALIsMaxRows?.Invoke(item)
            End If

            ' Callers receive a filtered clone, so changing it never alters the cached table.
            Return item.ApplyLinq(IsActive)

        Finally
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

End Class
End Namespace
