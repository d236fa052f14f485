' Serves team leave blackout rows from a per-instance in-memory cache. It loads them from a stored
' procedure only when no unexpired entry matches the requested ID and dates. Get first sweeps
' expired entries out of CacheItemList, then looks for a match. On a miss it opens a connection,
' fills a DataTable and adds the new CacheItem to the list. CacheExists lets callers test whether
' an entry with a given CacheItemID is still held.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TeamLeaveBlackout
    Public Class API

        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#Region "API Basic"
        ''' <summary>
        ''' Shared by every call on this API instance; BlockingCollection allows the take-and-re-add
        ''' sweep and concurrent adds from several threads.
        ''' </summary>
        Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "TeamLeaveBlackout"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one entry carries the ID, so duplicate IDs report False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function [Get](teamLeaveBlackoutID As Integer?, filterFromDate As Date?, filterToDate As Date?, TopRows As Integer?) As CacheItem

            'sort
            Dim L_Item As New CacheItem With {
                .TeamLeaveBlackoutID = teamLeaveBlackoutID,
                .FilterFromDate = filterFromDate,
                .FilterToDate = filterToDate
                }

            'Useful links
            '---------------------------------
            'https://stackoverflow.com/questions/37594544/best-way-for-removing-elements-from-a-blockingcollection-or-referenced-to-it-lis
            'https://www.c-sharpcorner.com/UploadFile/1e5156/using-blockingcollection-in-C-Sharp/

            'Remove all items which have an expired Updated date time
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' The default BlockingCollection is a FIFO queue, so taking from the front and
                ' re-adding at the back visits each entry once in a pass sized by the starting
                ' count; with three entries, one expired, the loop runs three times and leaves
                ' two.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next


            'Search registered cached list and obtain the last one
            Dim Item = L_Item
            ' Only the matching entry with the latest expiry is used. When none matches, Item stays
            ' L_Item with the caller's filters and no MasterData, and that triggers a fresh load.
            For Each oItem In CacheItemList.
                Where(
                    Function(cacheEntry)
                        ' Object.Equals treats two Nothing values as equal, so a call with ID 5
                        ' and no dates matches only an entry that also has both dates Nothing, not
                        ' one cached with a FromDate.
                        Return Object.Equals(cacheEntry.TeamLeaveBlackoutID, L_Item.TeamLeaveBlackoutID) AndAlso
                            Object.Equals(cacheEntry.FilterFromDate, L_Item.FilterFromDate) AndAlso
                            Object.Equals(cacheEntry.FilterToDate, L_Item.FilterToDate)
                    End Function
                ).
                OrderByDescending(
                    Function(cacheEntry)
                        Return cacheEntry.ExpiryDateTime
                    End Function
                )
                Item = oItem
                Exit For
            Next

            'No cache - retrieve data and add to cache list
            If Item.MasterData Is Nothing Then
                ' The tick count becomes the entry's identity, which CacheExists looks up later.
                Item.CacheItemID = Date.Now.Ticks
                ' The same number goes to all three settings lookups, which supply the timeout,
                ' expiry minutes and row cap for this load.
                Item.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(7250)
                Item.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(7250)
                Item.MaxRows = RENNONOR.DataLayer.GetMaxRows(7250)

                Dim oConn As New Framework.Connection
                Dim cmd As SqlCommand
                Dim da As New SqlDataAdapter
                Dim dt As New DataTable
                ' Holds the starting tick count, which is handed to Finalise with the outcome.
                Dim DurationMS As Long = Date.Now.Ticks
                Dim errorMessage As String = Nothing

                ' Keeps the parameters used on the item itself; the command gets a fresh list from
                ' SQLParameters below.
                Item.Parameters = Item.SQLParameters

                Try
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not oConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(oConn.ConnectionError)
                    End If
                    cmd = New SqlCommand With {
                    .Connection = oConn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = Item.QueryTimeout,
                    .CommandText = Item.ProcName
                }
                    cmd.Parameters.AddRange(Item.SQLParameters.ToArray)
                    da.SelectCommand = cmd
                    dt.BeginLoadData()
                    da.Fill(dt)
                    dt.EndLoadData()

                    'Max rows
                    Dim RowCount = dt.Rows.Count
                    ' With MaxRows 500 and 730 rows returned, IsMaxRows becomes True and only the
                    ' first 500 rows are kept.
                    If RowCount > Item.MaxRows Then
                        Item.IsMaxRows = True
                        dt = dt.AsEnumerable.Take(Item.MaxRows).CopyToDataTable
                    End If

                    Item.MasterData = dt
                    ' Added only after a successful fill, so a failed load leaves nothing cached
                    ' and the next call retries.
                    CacheItemList.Add(Item)

                    Item.Finalise(errorMessage, DurationMS)
                Catch SQLexc As SqlException
                    Item.Finalise(errorMessage, DurationMS, , , SQLexc)
                Catch Exc As Exception
                    Item.Finalise(errorMessage, DurationMS, , Exc)
                Finally
                    oConn?.CloseConn()
                    oConn.Dispose()
                    da.Dispose()
                End Try
            End If

            ' A failed load returns at once and skips the max-rows callback.
            If Item.Success = False Then
                Return Item
            End If

            'Max rows handling
            If Item.IsMaxRows Then
                ' Runs for fresh and cached entries alike, because IsMaxRows is kept on the cached
                ' item.
                RENNONOR.HandleDALIsMaxRows?.Invoke(Item)
            End If

            Return Item
        End Function
#End Region

#Region "API Extended"
#End Region

#Region "Linq"
#End Region

    End Class

End Namespace
