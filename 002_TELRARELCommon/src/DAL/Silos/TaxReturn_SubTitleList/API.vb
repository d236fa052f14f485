' Serves TaxReturn_SubTitleList data through a cache held by each API instance. Get checks row
' security, resolves the calling user and drops expired entries, then reuses the freshest cached
' item matching TaxReturnID and ClientID. On a miss it runs the stored procedure, trims the result
' to the row limit and caches it. Successful paths end in ApplyLinq, so callers get a filtered
' copy.
Imports TELRAREL.Common.Helpers
Imports SqlClient = Microsoft.Data.SqlClient

Namespace DAL.Silos.TaxReturn_SubTitleList
Public Class API
    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

#Region "Overridden Props"

    ''' <summary>
    ''' Shared by every Get call on this instance; an entry stays until a sweep in Get finds its
    ''' ExpiryDateTime has passed.
    ''' </summary>
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxReturn_SubTitleList"

    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one entry has the ID, so both zero entries and duplicate
            ' entries give False.
            Return (Aggregate item In CacheItemList Where item.CacheItemID = id Into Count()) = 1
        End Get
    End Property


#End Region

#Region "Constructor"

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

#End Region

#Region "Api Method"
    Public Function [Get](Optional TaxReturnID As Integer? = Nothing,
                          Optional ClientID As Integer? = Nothing,
                          Optional WebUID As Integer? = Nothing) As CacheItem

        ' Template holding the lookup key; it is replaced on a cache hit, and its still-empty
        ' MasterData marks a miss below.
        Dim cacheItem As New CacheItem(TaxReturnID, ClientID) With
            {
                .ProcName = "usp_GetTaxReturn_SubTitleList",
                .RootName = "TaxReturn_SubTitleList",
                .RootDisplayName = "TDO"
            }

        Dim realUserName As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try

            ' With row security on, a caller without a WebUID gets a finalised item with no query
            ' and no data.
            If RENNONOR.IsRowSecurity And Not WebUID.HasValue Then
                cacheItem.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
                Return cacheItem
            End If

            If WebUID.HasValue Then
                Dim setDBUserStatusCacheItem As Framework.CacheItem
                setDBUserStatusCacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not setDBUserStatusCacheItem.Success Then cacheItem.Finalise(realUserName, Nothing, setDBUserStatusCacheItem.ExtendedErrorMessage, Nothing, Nothing, False) : Return cacheItem
                ' Taken from the first row of the user lookup and passed to every later Finalise
                ' call.
                realUserName = (setDBUserStatusCacheItem.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME))
            End If

            'Clear any expired cache items
            For n = 1 To CacheItemList.Count
                'Remove item
                Dim taken As CacheItem = Nothing
                ' Each of the Count passes takes one entry and re-adds it only if it is unexpired;
                ' BlockingCollection defaults to a first-in first-out queue, so each original
                ' entry is checked once unless another thread changes the list.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            'Loop through each cache item with LINQ and get the first one that matches or return nothing

            For Each item In (From cachedItem In CacheItemList
                              Order By cachedItem.ExpiryDateTime Descending)
                ' Entries are scanned latest expiry first, so among several matches the freshest
                ' one is reused.
                If item.IsMaxRows Then
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) AndAlso GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                        cacheItem = item
                        Exit For
                    Else
                        Continue For
                    End If
                Else
                    If GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) AndAlso GeneralHelpers.ExactMatch(item.ClientID, ClientID) Then
                        cacheItem = item
                        Exit For
                    Else
                        Continue For
                    End If
                End If
            Next

            If cacheItem.MasterData Is Nothing Then

                'Set mandatory cache properties
                cacheItem.CacheItemID = Date.Now.Ticks
                cacheItem.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetTaxReturn_SubTitleList)
                cacheItem.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetTaxReturn_SubTitleList)
                cacheItem.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetTaxReturn_SubTitleList)

                'Run Query
                Dim setConnection As New Framework.Connection

                Dim sqlComm As SqlClient.SqlCommand
                Dim sqlAdapter As New SqlClient.SqlDataAdapter
                Dim sqlResults As New DataTable
                Dim createStartTicks As Long = Date.Now.Ticks
                ' SQLParameters builds new objects on each read, so this list never shares
                ' instances with the command's parameters.
                cacheItem.Parameters = cacheItem.SQLParameters

                Try

                    RENNONOR.ShowDALHourGlass?.Invoke()

                    If Not setConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(setConnection.ConnectionError)
                    End If

                    sqlComm = New SqlClient.SqlCommand With {.Connection = setConnection.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = cacheItem.QueryTimeout, .CommandText = cacheItem.ProcName}
                    sqlComm.Parameters.AddRange(cacheItem.SQLParameters.ToArray)

                    sqlAdapter.SelectCommand = sqlComm
                    sqlResults.BeginLoadData()
                    sqlAdapter.Fill(sqlResults)
                    sqlResults.EndLoadData()

                    'Max rows check
                    Dim totalRows As Integer = sqlResults.Rows.Count
                    ' For example, with MaxRows 500 and 620 rows returned, IsMaxRows is set and
                    ' only the first 500 rows are cached.
                    If totalRows > cacheItem.MaxRows Then
                        cacheItem.IsMaxRows = True
                        sqlResults = sqlResults.AsEnumerable.Take(cacheItem.MaxRows).CopyToDataTable
                    End If

                    'Cache new data
                    cacheItem.MasterData = sqlResults
                    CacheItemList.Add(cacheItem)
                    cacheItem.Finalise(realUserName, createStartTicks, Nothing, Nothing, Nothing, True)

                Catch sqlException As SqlClient.SqlException
                    cacheItem.Finalise(realUserName, createStartTicks, Nothing, Nothing, sqlException, False)
                Catch ex As Exception
                    cacheItem.Finalise(realUserName, createStartTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Runs on every outcome, including a failed open.
                    setConnection?.CloseConn()
                    setConnection.Dispose()
                    sqlAdapter.Dispose()
                End Try

                If Not cacheItem.Success Then Return cacheItem

            End If

            'Handle tray notification if isMaxRows
            If cacheItem.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(cacheItem)

            ' ApplyLinq always builds a new table, so callers cannot alter the cached MasterData.
            Return cacheItem.ApplyLinq(WebUID)

        Finally
            ' Runs on every exit, including the early returns that never showed the hourglass.
            RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

#End Region

End Class
End Namespace
