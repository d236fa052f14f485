Imports Microsoft.Data

Namespace DAL.Silos.TaxPropertyImprovement_SimpleList
''' <summary>
''' Fetches the simple list, caches it per instance, and returns a filtered copy with client row
''' security applied.
''' </summary>
Public Class API

    ''' <summary>
    ''' API.vb - wrapper functions for the DAL
    ''' </summary>
    ''' <remarks></remarks>


#Region "Data Handling and Caching"

    Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "TaxPropertyImprovement_SimpleList"

    Default ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one cached entry has this ID; no entry or a duplicate ID both
            ' give False.
            Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
        End Get

    End Property

#End Region

    Public Sub New(appDbCredentials As Framework.AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Retrieves TaxPropertyImprovement_SimpleList search results from the database.
    ''' </summary>
    ''' <param name="TaxPropertyID">Used as a search criteria and yields columns n/a dependent on the option.</param>
    ''' <param name="TaxReturnID">Used as a search criteria and yields columns n/a dependent on the option.</param>
    ''' <param name="WebUID">The user making the request (optional) if not provided, then no row-level security will be applied.</param>
    ''' <returns>DataTable containing search results and a Success indicator.</returns>
    ''' <remarks>
    ''' DateTime.Now - 17/8/2021 9:41:00 PM (UTC/GMT+8 hours)
    ''' </remarks>
    Public Function [Get](Optional TaxPropertyID As Integer? = Nothing,
                          Optional TaxReturnID As Integer? = Nothing,
                          Optional WebUID As Integer? = Nothing) As CacheItem

        Dim requestItem = New CacheItem(TaxPropertyID, TaxReturnID)
        With requestItem
            .ProcName = "usp_GetTaxPropertyImprovement_SimpleList"
            .RootName = "TaxPropertyImprovement_SimpleList"
            .RootDisplayName = "TaxPropertyImprovement_SimpleList"
        End With

        Dim currentUserName As String = Nothing
        Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try

            '--- is row level permissioning active?
            If Helpers.RENNONOR.IsRowSecurity AndAlso WebUID Is Nothing Then
                ' With row security on, a call without WebUID ends here, before any cache or
                ' database access.
                requestItem.Finalise(,,,, ,
                                       True)
                Return requestItem
            End If

            '--- retrieve currentusername (for auditing)
            If WebUID IsNot Nothing Then

                ' The user name is taken only for auditing; a failed lookup returns its error
                ' before the cache is read.
                Dim send = Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
                If Not send.Success Then
                    requestItem.Finalise(currentUserName,, send.ExtendedErrorMessage)
                    Return requestItem
                End If
                ' A successful lookup must hold at least one row; otherwise Rows(0) throws past
                ' every catch, and only the outer Finally runs.
                currentUserName = send.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)

            End If

            '--- remove all expired items
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > Date.Now Then CacheItemList.Add(taken)
            Next

            '--- look for a FULL dataset cache hit from most recent to oldest
            For Each item In (From i In CacheItemList Order By i.ExpiryDateTime Descending)

                ' MAXROWS - partial cache from MAXROWS request
                If item.IsMaxRows Then
                    If Helpers.GeneralHelpers.ExactMatch(item.TaxPropertyID, TaxPropertyID) AndAlso
                   Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID) Then
                        ' A truncated entry may lack rows for a wider request, so it is reused
                        ' only when both IDs pass ExactMatch.
                        requestItem = item
                        Exit For
                    End If
                Else
                    ' FULL - full dataset cache hit
                    If (item.TaxPropertyID Is Nothing OrElse Helpers.GeneralHelpers.ExactMatch(item.TaxPropertyID, TaxPropertyID)) AndAlso
                       (item.TaxReturnID Is Nothing OrElse Helpers.GeneralHelpers.ExactMatch(item.TaxReturnID, TaxReturnID)) Then
                        ' A full entry with a Nothing ID holds rows for every value of that ID, so
                        ' it serves narrower requests; e.g. entry (Nothing, 7) answers (12, 7),
                        ' and ApplyLinq keeps property 12.
                        requestItem = item
                        Exit For
                    End If
                End If

            Next

            '--- get data if cache miss
            If requestItem.MasterData Is Nothing Then

                ' setup caching information
                requestItem.CacheItemID = Date.Now.Ticks
                ' Timeout, expiry and row limit are read only on a miss; a cached entry keeps its
                ' stored values.
                requestItem.QueryTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(myEnums.DBView.TaxPropertyImprovement_SimpleList)
                requestItem.CacheExpiryMins = Helpers.RENNONOR.DataLayer.GetCacheExpiryMins(myEnums.DBView.TaxPropertyImprovement_SimpleList)
                requestItem.MaxRows = Helpers.RENNONOR.DataLayer.GetMaxRows(myEnums.DBView.TaxPropertyImprovement_SimpleList)

                Dim appDBConnection = New Framework.Connection()

                Dim command As SqlClient.SqlCommand
                Dim adapter As New SqlClient.SqlDataAdapter()
                Dim resultTable As New DataTable
                Dim startTime = Date.Now.Ticks

                requestItem.Parameters = requestItem.SQLParameters

                Try

                    '--- open a connection
                    If Helpers.RENNONOR.ShowDALHourGlass IsNot Nothing Then Helpers.RENNONOR.ShowDALHourGlass()
                    ' A failed open is raised so the catch below records ConnectionError through
                    ' Finalise.
                    If Not appDBConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(appDBConnection.ConnectionError)
                    End If

                    '--- prepare the command
                    command = New SqlClient.SqlCommand With {.Connection = appDBConnection.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = requestItem.QueryTimeout,
                            .CommandText = requestItem.ProcName}
                    ' A fresh parameter list, since a SqlParameter can belong to only one
                    ' command's collection.
                    command.Parameters.AddRange(requestItem.SQLParameters.ToArray)

                    '--- prepare the adapater and fill the table
                    adapter.SelectCommand = command
                    resultTable.BeginLoadData()
                    adapter.Fill(resultTable)
                    resultTable.EndLoadData()

                    '--- maximum rows
                    If resultTable.Rows.Count > requestItem.MaxRows Then

                        requestItem.IsMaxRows = True

                        ' E.g. MaxRows 500 and 620 rows keeps the first 500; a MaxRows of zero or
                        ' less leaves nothing to copy, so CopyToDataTable throws and the request
                        ' fails.
                        resultTable = (From row In resultTable.AsEnumerable Take requestItem.MaxRows).CopyToDataTable

                    End If

                    '--- store in memory cache
                    requestItem.MasterData = resultTable
                    ' Cached rows are not yet filtered by client, so one entry serves every
                    ' WebUID; security is applied per call in ApplyLinq.
                    CacheItemList.Add(requestItem)

                    '--- prepare a successful response
                    requestItem.Finalise(currentUserName, startTime, Nothing, Nothing, Nothing)

                Catch sqlex As SqlClient.SqlException
                    requestItem.Finalise(currentUserName, startTime, Nothing, Nothing, sqlex)
                Catch ex As Exception
                    requestItem.Finalise(currentUserName, startTime, Nothing, ex, Nothing)
                Finally
                    If appDBConnection IsNot Nothing Then appDBConnection.CloseConn()
                    appDBConnection.Dispose()
                    adapter.Dispose()
                End Try

                '--- if the request failed then return early
                If Not requestItem.Success Then
                    ' A failed fetch skips the max-rows handler and filtering and is never cached.
                    Return requestItem
                End If

            End If

            ' The handler gets the unfiltered entry; the caller then receives ApplyLinq's new
            ' table, never the cached one.
            If requestItem.IsMaxRows Then
                If Not Helpers.RENNONOR.HandleDALIsMaxRows Is Nothing Then Helpers.RENNONOR.HandleDALIsMaxRows(requestItem)
            End If

            '--- filter the results using LINQ
            Return requestItem.ApplyLinq(TaxPropertyID, TaxReturnID, WebUID)

        Finally
            ' Runs on every exit, including the early security returns and cache hits.
            If Helpers.RENNONOR.HideDALHourGlass IsNot Nothing Then Helpers.RENNONOR.HideDALHourGlass()
        End Try

    End Function

End Class
End Namespace
