' Loads TaxPropertyImprovement_List rows through a stored procedure and keeps the results in an
' in-memory cache that belongs to each API instance. Get first removes expired entries. It then
' returns the first live entry whose two keys match the request, searching from the latest expiry
' down. On a miss it opens a connection with the stored credentials, fills a DataTable, cuts it to
' the configured row limit, adds the item to the cache and finalises it with timing and any error.
' Truncated results, whether fresh or cached, go to the max-rows handler when one is set, and the
' hide-hourglass callback runs on every exit.
Imports Microsoft.Data

Namespace DAL.Silos.TaxPropertyImprovement_List
Public Class API

    ''' <summary>
    ''' API.vb - wrapper functions for the DAL
    ''' </summary>
    ''' <remarks></remarks>


#Region "Data Handling and Caching"

    ''' <summary>
    ''' Credentials from the constructor, used for every connection opened on a cache miss.
    ''' </summary>
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    ''' <summary>
    ''' Per-instance cache. An unbounded BlockingCollection is backed by a ConcurrentQueue, so
    ''' TryTake removes from the front and Add appends at the back.
    ''' </summary>
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxPropertyImprovement_List"

    ''' <summary>
    ''' Default property: api(id) is True only when exactly one cached item has that CacheItemID;
    ''' zero or several matches give False.
    ''' </summary>
    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get

    End Property

#End Region

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Retrieves TaxPropertyImprovement_List search results from the database.
    ''' </summary>
    ''' <param name="TaxPropertyID">Used as a search criteria and yields columns n/a dependent on the option.</param>
    ''' <param name="TaxReturnID">Used as a search criteria and yields columns n/a dependent on the option.</param>
    ''' <returns>DataTable containing search results and a Success indicator.</returns>
    ''' <remarks>
    ''' DateTime.Now - 10/7/2021 3:26:20 AM (UTC/GMT-4)
    ''' </remarks>
    Public Function [Get](Optional TaxPropertyID As Integer? = Nothing,
                          Optional TaxReturnID As Integer? = Nothing) As CacheItem

        ' Puts the request's keys into a fresh item; a cache hit replaces it with the cached item,
        ' and a miss makes it the new cache entry.
        Dim requestItem = New CacheItem(TaxPropertyID, TaxReturnID)
        With requestItem
            .ProcName = "usp_GetTaxPropertyImprovement_List"
            .RootName = "TaxPropertyImprovement_List"
            .RootDisplayName = "TaxPropertyImprovement_List"
        End With

        ' Stays Nothing in this API and is passed to Finalise as the user name.
        Dim currentUserName As String = Nothing
        ' Recorded on every call, cache hits included.
        Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' Takes each entry once and re-adds it only if it has not expired. Re-added items go
            ' to the back of the queue, so Count passes visit each original entry once when no
            ' other thread touches the list.
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            '--- look for a FULL dataset cache hit from most recent to oldest
            For Each item In (From i In CacheItemList Order By i.ExpiryDateTime Descending)

                ' MAXROWS - partial cache from MAXROWS request
                If item.IsMaxRows Then
                    ' Truncated and full entries are matched the same way here: both keys must
                    ' pass ExactMatch against the request.
                    If Helpers.GeneralHelpers.ExactMatch(item.TaxPropertyID, TaxPropertyID) AndAlso
                   Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        requestItem = item
                        Exit For
                    End If
                Else
                    ' FULL - full dataset cache hit
                    If Helpers.GeneralHelpers.ExactMatch(item.TaxPropertyID, TaxPropertyID) AndAlso
                       Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        requestItem = item
                        Exit For
                    End If
                End If

            Next

            '--- get data if cache miss
            If requestItem.MasterData Is Nothing Then

                ' setup caching information
                requestItem.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry minutes and row limit come from per-view settings in the data
                ' layer.
                requestItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(myEnums.DBView.TaxPropertyImprovement_List)
                requestItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(myEnums.DBView.TaxPropertyImprovement_List)
                requestItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(myEnums.DBView.TaxPropertyImprovement_List)

                Dim appDBConnection = New Framework.Connection()

                Dim command As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter()
                Dim resultTable As New DataTable
                Dim startTime = Date.Now.Ticks

                ' SQLParameters builds a new list on each read, so the list stored here is
                ' separate from the one added to the command below.
                requestItem.Parameters = requestItem.SQLParameters

                Try

                    '--- open a connection
                    If Helpers.RENNONOR.ShowDALHourGlass IsNot Nothing Then Helpers.RENNONOR.ShowDALHourGlass()
                    ' OpenConn reports failure by returning False; throwing here sends it to the
                    ' general catch, so Finalise records the ConnectionError text.
                    If Not appDBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(appDBConnection.ConnectionError)
                    End If

                    '--- prepare the command
                    command = New SqlClient.SqlCommand With {.Connection = appDBConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = requestItem.QueryTimeout,
                            .CommandText = requestItem.ProcName}
                    command.Parameters.AddRange(requestItem.SQLParameters.ToArray)

                    '--- prepare the adapater and fill the table
                    adapter.SelectCommand = command
                    ' BeginLoadData turns off notifications, index upkeep and constraint checks
                    ' while Fill loads rows, and EndLoadData turns them back on.
                    resultTable.BeginLoadData()
                    adapter.Fill(resultTable)
                    resultTable.EndLoadData()

                    '--- maximum rows
                    If resultTable.Rows.Count > requestItem.MaxRows Then

                        ' Example: with MaxRows 500 and 620 rows returned, the item is marked
                        ' truncated and keeps only the first 500 rows.
                        requestItem.IsMaxRows = True

                        resultTable = (From row In resultTable.AsEnumerable Take requestItem.MaxRows).CopyToDataTable

                    End If

                    '--- store in memory cache
                    requestItem.MasterData = resultTable
                    ' MasterData is set before the item is cached, so every cached entry has data
                    ' and later lookups treat it as a hit; a failure before this point leaves the
                    ' cache unchanged.
                    CacheItemList.Add(requestItem)

                    '--- prepare a successful response
                    requestItem.Finalise(currentUserName, startTime, Nothing, Nothing, Nothing)

                Catch sqlex As SqlClient.SqlException
                    ' SqlException derives from Exception, so it must be caught first; it goes in
                    ' Finalise's fifth argument and other errors go in the fourth.
                    requestItem.Finalise(currentUserName, startTime, Nothing, Nothing, sqlex)
                Catch ex As Exception
                    requestItem.Finalise(currentUserName, startTime, Nothing, ex, Nothing)
                Finally
                    ' Runs on success and on failure, so the connection and the adapter are
                    ' released either way.
                    If appDBConnection IsNot Nothing Then appDBConnection.CloseConn()
                    appDBConnection.Dispose()
                    adapter.Dispose()
                End Try

                '--- if the request failed then return early
                If Not requestItem.Success Then
                    ' Failed requests skip the max-rows handler and return with the error state
                    ' Finalise recorded.
                    Return requestItem
                End If

            End If

            If requestItem.IsMaxRows Then
                ' Also runs on cache hits, because IsMaxRows stays set on the cached item.
                If Not Helpers.RENNONOR.HandleDALIsMaxRows Is Nothing Then Helpers.RENNONOR.HandleDALIsMaxRows(requestItem)
            End If

            '--- return success
            Return requestItem

        Finally
            ' Runs on every exit, including cache hits where the show callback was never called.
            If Helpers.RENNONOR.HideDALHourGlass IsNot Nothing Then Helpers.RENNONOR.HideDALHourGlass()
        End Try

    End Function

End Class
End Namespace
