' Reads, saves and deletes exchange rate sources through three stored procedures, keeping fetched
' results in an in-memory cache. Get first drops expired items from CacheItemList, then reuses a
' cached CacheItem whose IsFileImport criteria fit the request; only on a miss does it query
' usp_GetExchangeRateSource, trim the rows to MaxRows, and cache the new item. Save and Delete run
' their procedures, signal web cache expiry when not running as web, and always call the
' CacheExpiry method for their action before closing the connection. Each public method records
' LastActivityDateTime and hides the DAL hourglass on exit.
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.ExchangeRateSource
    Public Class API
#Region "Initialise Connection String and Last Data Check"
        ''' <summary>Credentials for connecting to the application database.</summary>
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials

        ''' <summary>The data access layer provides access to multiple data sources, for access to the application database <paramref name="appDbCredentials"/> containing server and login information are required.</summary>
        ''' <param name="appDbCredentials">Credentials for accessing the applications database</param>
        Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

#Region "Get"
        ''' <summary>Get data on Exchange Rate Source</summary>
        Public Function [Get](Optional IsFileImport As Boolean = False) As CacheItem
            ' Setup parameters (if any) and information about this process
            Dim ProcResult As New CacheItem(IsFileImport) With {
                .ProcName = "usp_GetExchangeRateSource",
                .RootName = "ExchangeRateSource",
                .RootDisplayName = "ExchangeRateSource"
            }

            ' Create name for return data object (if there is one)
            Dim ExpectedReturnDataTableName As String = Nothing

            ' Record date of last activity
            RENNONOR.LastActivityDateTime = DateTime.Now

            ' The outer Try only guarantees HideDALHourGlass runs, whether the result comes from
            ' the cache or the database.
            Try
                ' Remove expired items from cache
                For n = 1 To CacheItemList.Count
                    Dim taken As CacheItem = Nothing
                    ' Count is read once, and each pass takes one item and puts it back only if it
                    ' has not expired; with the collection's default first-in first-out order
                    ' every item is visited once, so with 3 items of which 1 is expired, 3 passes
                    ' leave 2 in their original order.
                    If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
                Next

                ' Check cache, if item is cached and has not expired return that
                For Each item In CacheItemList.OrderByDescending(Function(i) i.ExpiryDateTime)
                    ' Items are tried from the latest expiry down. An item truncated at MaxRows is
                    ' reused only when ExactMatch accepts its IsFileImport against the request; an
                    ' untruncated item fetched with IsFileImport False serves either request, and
                    ' one fetched with True serves only a True request.
                    If item.IsMaxRows Then
                        ' If previous sproc return cache was max retrun rows, only match on identical criteria
                        If Common.Helpers.ExactMatch(item.IsFileImport, IsFileImport) Then
                            ProcResult = item
                            Exit For
                        End If

                    ElseIf item.IsFileImport = False OrElse item.IsFileImport = IsFileImport Then
                        ' Cached data is valid for criteria, grab it
                        ProcResult = item
                        Exit For
                    End If
                Next

                ' Items enter the cache only after MasterData is set below, so a non-Nothing
                ' MasterData here means a cache hit and the database is skipped.
                If ProcResult.MasterData Is Nothing Then
                    ' Assign Connection for this interaction
                    ProcResult.CacheItemID = DateTime.Now.Ticks
                    ' The tick count taken just before this line becomes CacheItemID, the key
                    ' CacheExists looks up; timeout, expiry minutes and row limit all come from
                    ' the per-procedure settings for usp_GetExchangeRateSource.
                    ProcResult.QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetExchangeRateSource)
                    ProcResult.CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetExchangeRateSource)
                    ProcResult.MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetExchangeRateSource)

                    ' Connect to the database and go get the Exchange Rate Source
                    Dim cn As New Framework.Connection
                    Dim comm As SqlClient.SqlCommand
                    Dim dAdapter As New SqlClient.SqlDataAdapter
                    Dim dt As New DataTable
                    Dim startquerytimer As Long = DateTime.Now.Ticks
                    ' Parameters is given the same list the command is filled from, so the result
                    ' reports the parameters actually sent.
                    ProcResult.Parameters = ProcResult.SQLParameters
                    Try
                        RENNONOR.ShowDALHourGlass?.Invoke()
                        If Not cn.OpenConn(_appDbCredentials.Server,
                                           _appDbCredentials.Database,
                                           _appDbCredentials.UserName,
                                           _appDbCredentials.Password) Then Throw New Exception(cn.ConnectionError)
                        comm = New SqlClient.SqlCommand With {
                            .Connection = cn.Conn,
                            .CommandType = CommandType.StoredProcedure,
                            .CommandTimeout = ProcResult.QueryTimeout,
                            .CommandText = ProcResult.ProcName
                        }
                        comm.Parameters.AddRange(ProcResult.SQLParameters.ToArray)
                        dAdapter.SelectCommand = comm
                        ' BeginLoadData suspends notifications, index maintenance and constraint
                        ' checks while Fill adds rows; EndLoadData turns them back on once all
                        ' rows are in.
                        dt.BeginLoadData()
                        dAdapter.Fill(dt)
                        dt.EndLoadData()
                        ' MaxRows is nullable, so when it is Nothing the comparison is not True
                        ' and no trimming happens. With MaxRows 500 and 620 rows returned,
                        ' IsMaxRows is set and only the first 500 rows are kept.
                        If dt.Rows.Count > ProcResult.MaxRows Then
                            ProcResult.IsMaxRows = True
                            dt = dt.AsEnumerable.Take(ProcResult.MaxRows.Value).CopyToDataTable() ' Trim down to MaxRows number of rows
                        End If
                        ProcResult.MasterData = dt

                        ' Only a fill that completed reaches this Add, so a failed query is never
                        ' cached and the next Get queries again.
                        CacheItemList.Add(ProcResult)

                        ProcResult.Finalise(ExpectedReturnDataTableName,
                                             startquerytimer,
                                             Nothing,
                                             Nothing,
                                             Nothing,
                                             False)
                    Catch ex As SqlClient.SqlException
                        ' SqlException is handed to Finalise in the fifth argument, other
                        ' exceptions in the fourth below, and neither path adds anything to the
                        ' cache.
                        ProcResult.Finalise(ExpectedReturnDataTableName,
                                             startquerytimer,
                                             Nothing,
                                             Nothing,
                                             ex,
                                             False)
                    Catch ex As Exception
                        ProcResult.Finalise(ExpectedReturnDataTableName,
                                             startquerytimer,
                                             Nothing,
                                             ex,
                                             Nothing,
                                             False)
                    Finally
                        If cn IsNot Nothing Then cn.CloseConn()
                        cn.Dispose()
                        ' The adapter is disposed here; the command it held is not disposed
                        ' separately.
                        dAdapter.Dispose()
                    End Try

                    ' On failure the result is returned as Finalise left it, skipping the max-rows
                    ' callback and ApplyLinq.
                    If ProcResult.Success = False Then Return ProcResult

                End If

                ' Fires for a truncated result whether it was just fetched or came from the cache,
                ' so the caller is told each time rows were cut.
                If ProcResult.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(ProcResult)

                ' The returned value is ApplyLinq applied with the requested IsFileImport, which
                ' lets one cached item built with False serve a True request too.
                Return ProcResult.ApplyLinq(IsFileImport)

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region
#Region "Save"
        ''' <summary>Save a Exchange Rate Source</summary>
        Public Function Save(ExchangeRateSourceID As Integer?, ExchangeRateSourceName As String, IsFileImport As Boolean) As Framework.ProcResult
            ' Setup parameters (if any) and information about this process
            Dim SQLParameters As New List(Of SqlClient.SqlParameter)

            ' Create name for return data object (if there is one)
            Dim ExpectedReturnDataTableName As String = Nothing

            ' Record date of last activity
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' InputOutput lets the procedure send back the identifier it saved under, read
                ' after ExecuteNonQuery.
                SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ExchangeRateSourceID", SqlDbType.Int, ParameterDirection.InputOutput, ExchangeRateSourceID))
                SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ExchangeRateSourceName", SqlDbType.VarChar, ParameterDirection.Input, ExchangeRateSourceName))
                SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("IsFileImport", SqlDbType.Bit, ParameterDirection.Input, IsFileImport))
                ' ProcType SAVE marks this result as a save, unlike the PROCESS type used by the
                ' import procedures.
                Dim ProcResult As New Framework.ProcResult With {
                    .ProcName = "usp_SaveExchangeRateSource",
                    .RootName = "ExchangeRateSource",
                    .Parameters = SQLParameters,
                    .ProcType = DAL.Constants.Enums.ProcType.SAVE
                }
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Connect to the Database
                Dim DBConn As New Framework.Connection
                Dim comm As SqlClient.SqlCommand
                Dim startquerytimer As Long = DateTime.Now.Ticks
                Try
                    ' A connection failure throws with ConnectionError so the general catch
                    ' records it; nothing is executed or cached in that case.
                    If Not DBConn.OpenConn(_appDbCredentials.Server,
                                           _appDbCredentials.Database,
                                           _appDbCredentials.UserName,
                                           _appDbCredentials.Password) Then Throw New Exception(DBConn.ConnectionError)

                    comm = New SqlClient.SqlCommand With {
                        .Connection = DBConn.Conn,
                        .CommandType = CommandType.StoredProcedure,
                        .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_SaveExchangeRateSource),
                        .CommandText = ProcResult.ProcName
                    }

                    comm.Parameters.AddRange(SQLParameters.ToArray)
                    ' The identifier comes back in the output parameter; a DBNull there is turned
                    ' into an exception so a save that returned no id is reported as failed.
                    comm.ExecuteNonQuery()
                    ' Because [@ExchangeRateSourceID] is also marked as an OutputParameter, the value is available straight away, no need to call AREValues():

                    If comm.Parameters("@ExchangeRateSourceID").Value Is DBNull.Value Then Throw New Exception("No value was returned for ExchangeRateSourceID")
                    ' The boxed Integer output value is cast to Integer? and exposed as
                    ' ReturnValue for the caller.
                    ProcResult.ReturnValue = DirectCast(comm.Parameters("@ExchangeRateSourceID").Value, Integer?)

                    ' DBWebCacheExpiry.Save is called only when not running as web, naming the
                    ' save procedure.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_SaveExchangeRateSource)

                    ProcResult.Finalise(ExpectedReturnDataTableName, _
                                         startquerytimer, _
                                         Nothing, _
                                         Nothing, _
                                         Nothing, _
                                         False)
                Catch ex As SqlClient.SqlException
                    ProcResult.Finalise(ExpectedReturnDataTableName, _
                                         startquerytimer, _
                                         Nothing, _
                                         Nothing, _
                                         ex, _
                                         False)
                Catch ex As Exception
                    ' Covers the DBNull check above as well as connection and other non-SQL
                    ' failures, passing the exception as the fourth argument.
                    ProcResult.Finalise(ExpectedReturnDataTableName, _
                                         startquerytimer, _
                                         Nothing, _
                                         ex, _
                                         Nothing, _
                                         False)
                Finally
                    ' ExpireSaveRelatedCache runs in Finally, so it is called after a failed save
                    ' as well as a successful one.
                    CacheExpiry.ExpireSaveRelatedCache()
                    If DBConn IsNot Nothing Then DBConn.CloseConn()
                    DBConn.Dispose()
                End Try

                ' Returned after the Finally has run, so any cache expiry for the save has already
                ' happened by the time the caller sees the result.
                Return ProcResult

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function
#End Region
#Region "Delete"
        ''' <summary>Delete a Exchange Rate Source</summary>
        Public Function Delete(ExchangeRateSourceID As Integer?) As Framework.ProcResult
            ' Setup parameters (if any) and information about this process
            Dim SQLParameters As New List(Of SqlClient.SqlParameter)

            ' Create name for return data object (if there is one)
            Dim ExpectedReturnDataTableName As String = Nothing

            ' Record date of last activity
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try
                ' The identifier is input only here, since the delete procedure returns nothing
                ' that is read back.
                SQLParameters.Add(DAL.Helpers.ParameterHelper.CreateParameter("ExchangeRateSourceID", SqlDbType.Int, ParameterDirection.Input, ExchangeRateSourceID))
                ' ProcType DELETE labels this result, matching the SAVE and PROCESS types used
                ' elsewhere.
                Dim ProcResult As New Framework.ProcResult With {
                  .ProcName = "usp_DeleteExchangeRateSource",
                  .RootName = "ExchangeRateSource",
                  .Parameters = SQLParameters,
                  .ProcType = DAL.Constants.Enums.ProcType.DELETE
                }
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Connect to the Database
                Dim DBConn As New Framework.Connection
                Dim comm As SqlClient.SqlCommand
                Dim startquerytimer As Long = DateTime.Now.Ticks
                Try
                    ' Failure to open throws ConnectionError so the general catch can report it
                    ' through Finalise.
                    If Not DBConn.OpenConn(_appDbCredentials.Server,
                                           _appDbCredentials.Database,
                                           _appDbCredentials.UserName,
                                           _appDbCredentials.Password) Then Throw New Exception(DBConn.ConnectionError)

                    comm = New SqlClient.SqlCommand With {
                    .Connection = DBConn.Conn,
                    .CommandType = CommandType.StoredProcedure,
                    .CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_DeleteExchangeRateSource),
                    .CommandText = ProcResult.ProcName
                  }

                    comm.Parameters.AddRange(SQLParameters.ToArray)
                    ' No result set or output is read; success is judged only by the absence of an
                    ' exception.
                    comm.ExecuteNonQuery()

                    ' As with Save, web cache expiry is signalled only when not running as web,
                    ' here naming the delete procedure.
                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_DeleteExchangeRateSource)

                    ProcResult.Finalise(ExpectedReturnDataTableName, _
                                         startquerytimer, _
                                         Nothing, _
                                         Nothing, _
                                         Nothing, _
                                         False)
                Catch ex As SqlClient.SqlException
                    ' A SqlException, such as one raised by the procedure itself, goes into
                    ' Finalise's fifth argument.
                    ProcResult.Finalise(ExpectedReturnDataTableName, _
                                         startquerytimer, _
                                         Nothing, _
                                         Nothing, _
                                         ex, _
                                         False)
                Catch ex As Exception
                    ProcResult.Finalise(ExpectedReturnDataTableName, _
                                         startquerytimer, _
                                         Nothing, _
                                         ex, _
                                         Nothing, _
                                         False)
                Finally
                    ' ExpireDeleteRelatedCache is called in Finally, so it runs whether or not the
                    ' delete succeeded.
                    CacheExpiry.ExpireDeleteRelatedCache()
                    If DBConn IsNot Nothing Then DBConn.CloseConn()
                    DBConn.Dispose()
                End Try

                Return ProcResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

#End Region
#Region "Cache and Locks"
        ''' <summary>
        ''' Instance cache filled only by Get; being Friend, other code in the assembly can reach
        ''' it, and Get both reads it and prunes expired items from it.
        ''' </summary>
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ExchangeRateSource"

        Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
                Get
                    ' True only when exactly one cached item carries this id; no match or a shared
                    ' id both return False. Declared Default, so it reads as api(id).
                    Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
                End Get
        End Property

#End Region

    End Class

End Namespace
