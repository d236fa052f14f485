' Reads a ready-to-send client list through a cached, parameterless stored-procedure call, and
' runs a second procedure that processes one client. Get drops expired items, reuses the unexpired
' item with the latest expiry if there is one, and otherwise fills and caches a new item. Execute
' builds its parameters directly and runs its procedure as a non-query. It collects the server's
' info and PRINT messages into a StringBuilder through a connection event handler, then clears
' process-related cache in its Finally. _infoMessage is instance state that each Execute call
' replaces and that Proc_InfoMessage appends to.
Imports System.Text
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework.Extensions


Namespace DAL.Silos.Client_ReadyToSendToCCH
Public Class API


#Region "Settings"

    ''' <summary>
    ''' Supplied at construction and read by both Get and Execute whenever they open a connection.
    ''' </summary>
    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials

    ' base setup stuff
    Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
    ''' <summary>
    ''' Label for this cache, matching the root name set on each item.
    ''' </summary>
    Friend Property CacheName As String = "Client_ReadyToSendToCCH"

    ''' <summary>
    ''' True only when exactly one cached item has the given id; zero or duplicate ids give False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            'return true if already exists in cache
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    ''' <summary>
    ''' Replaced at the start of each Execute, appended to by Proc_InfoMessage, and handed to the
    ''' result in Execute's Finally.
    ''' </summary>
    Private _infoMessage As StringBuilder


#End Region

#Region "Public Methods"

    Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
        MyBase.New()
        _appDbCredentials = appDbCredentials
    End Sub

    ''' <summary>
    ''' Takes no filters, so any unexpired cached item counts as a match.
    ''' </summary>
    Public Function [Get]() As CacheItem

        Dim result = New CacheItem()
        result.ProcName = "usp_GetClient_ReadyToSendToCCH"
        result.RootName = "Client_ReadyToSendToCCH"
        result.RootDisplayName = "Client_ReadyToSendToCCH"

        Dim SourceString As String = Nothing

        ' Recorded on every call, including cache hits.
        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            ' Clear out expired cache items
            ' without this - possible memory leak 
            For n = 1 To CacheItemList.Count
                Dim taken As CacheItem = Nothing
                ' Count is read once, so each item is taken once and re-added only while its
                ' expiry is still in the future.
                If CacheItemList.TryTake(taken) AndAlso taken.ExpiryDateTime > DateTime.Now Then CacheItemList.Add(taken)
            Next

            ' Try to find a cached item
            For Each thisItem In CacheItemList.OrderByDescending(Function(item) item.ExpiryDateTime)
                ' The first item in descending-expiry order is taken, whether or not its rows were
                ' cut at MaxRows.
                result = thisItem
                Exit For
            Next


            ' If we didn't find a cached CacheItem, create one
            If result.MasterData Is Nothing Then
                ' create CacheItemID using datetime stamp
                result.CacheItemID = DateTime.Now.Ticks

                With result
                    ' Per-procedure settings are looked up only when a query actually runs.
                    .QueryTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_GetClient_ReadyToSendToCCH)
                    .CacheExpiryMins = RENNONOR.DataLayer.GetCacheExpiryMins(Constants.Enums.DBProcData.usp_GetClient_ReadyToSendToCCH)
                    .MaxRows = RENNONOR.DataLayer.GetMaxRows(Constants.Enums.DBProcData.usp_GetClient_ReadyToSendToCCH)
                End With

                ' run sp code
                Dim dbConn As New DAL.Framework.Connection
                Dim dbCmd As SqlClient.SqlCommand
                Dim dbAdapter As New SqlClient.SqlDataAdapter
                Dim dbDataTable As New DataTable

                ' Start time, passed to Finalise on every outcome.
                Dim ProcTicks = DateTime.Now.Ticks

                result.Parameters = result.SQLParameters

                Try
                    ' The hourglass is shown only when the database is queried.
                    RENNONOR.ShowDALHourGlass?.Invoke()

                    ' open connection
                    If Not dbConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New System.Exception(dbConn.ConnectionError)

                    dbCmd = New SqlClient.SqlCommand With {.Connection = dbConn.Conn, .CommandType = CommandType.StoredProcedure, .CommandTimeout = result.QueryTimeout, .CommandText = result.ProcName}

                    dbCmd.Parameters.AddRange(result.SQLParameters.ToArray)
                    dbAdapter.SelectCommand = dbCmd

                    ' BeginLoadData and EndLoadData suspend notifications and constraint checks
                    ' during Fill.
                    dbDataTable.BeginLoadData()
                    dbAdapter.Fill(dbDataTable)
                    dbDataTable.EndLoadData()

                    ' check for maxrows and trim if needed
                    Dim rowCount = dbDataTable.Rows.Count

                    ' With MaxRows 200 and 250 rows, the item is flagged and keeps the first 200.
                    ' A MaxRows with no value makes the comparison not True, so nothing is
                    ' trimmed.
                    If rowCount > result.MaxRows Then
                        result.IsMaxRows = True
                        dbDataTable = dbDataTable.AsEnumerable.Take(result.MaxRows.Value).CopyToDataTable
                    End If

                    ' A set MasterData is what lets the next call reuse this item.
                    result.MasterData = dbDataTable

                    ' add result to cache
                    CacheItemList.Add(result)

                    ' finalise
                    result.Finalise(SourceString, ProcTicks, Nothing, Nothing, Nothing, False)

                Catch sqlex As SqlClient.SqlException
                    ' A failed fill skips the Add above, so nothing is cached.
                    result.Finalise(SourceString, ProcTicks, Nothing, Nothing, sqlex, False)

                Catch ex As Exception
                    result.Finalise(SourceString, ProcTicks, Nothing, ex, Nothing, False)

                Finally
                    dbConn?.CloseConn()

                    dbConn.Dispose()
                    dbAdapter.Dispose()

                End Try

                ' Failed items return before the max-rows handler.
                If Not result.Success Then Return result
            End If

            ' can do any member sorting, paging and filtering here
            If result.IsMaxRows Then RENNONOR.HandleDALIsMaxRows?.Invoke(result)

            Return result

        Finally
            ' Runs on every return path, including cache hits and failures.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try
    End Function

    ''' <summary>
    ''' Runs the processing procedure once with optional ClientID and WebUID, and returns a
    ''' ProcResult marked as a PROCESS. Errors are recorded on the result rather than thrown.
    ''' </summary>
    Public Function Execute(Optional ClientID? As Integer = Nothing, Optional WebUID? As Integer = Nothing) As DAL.Framework.ProcResult

        Dim pList As New List(Of SqlClient.SqlParameter)
        Dim SourceString As String = Nothing

        RENNONOR.LastActivityDateTime = DateTime.Now
        Try
            ' set Params for proc
            pList.Add(Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
            pList.Add(Helpers.ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

            ' create result item
            Dim result As New DAL.Framework.ProcResult With {.ProcName = "usp_ProcessClient_ReadyToSendToCCH", .RootName = "Client_ReadyToSendToCCH",
                                        .Parameters = pList, .ProcType = Constants.Enums.ProcType.PROCESS}

            ' show hourglass
            RENNONOR.ShowDALHourGlass?.Invoke()

            ' open db
            Dim DatabaseConnection As New DAL.Framework.Connection
            ' Created before the inner Try so its Finally can reach Connection and detach the
            ' handler.
            Dim DatabaseCommand As New SqlClient.SqlCommand
            Dim ProcTicks = DateTime.Now.Ticks
            ' A new builder for each call, so messages from an earlier call don't carry over.
            _infoMessage = New StringBuilder
            Try
                ' open connection
                If Not DatabaseConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New System.Exception(DatabaseConnection.ConnectionError)

                DatabaseCommand.Connection = DatabaseConnection.Conn
                DatabaseCommand.CommandType = CommandType.StoredProcedure
                ' The timeout comes from the processing procedure's own setting.
                DatabaseCommand.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessClient_ReadyToSendToCCH)
                DatabaseCommand.CommandText = result.ProcName
                DatabaseCommand.Parameters.AddRange(pList.ToArray)

                ' Attached before ExecuteNonQuery so that messages raised while the procedure runs
                ' are captured.
                AddHandler DatabaseCommand.Connection.InfoMessage, New SqlClient.SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

                ' execute sql
                DatabaseCommand.ExecuteNonQuery()

                ' update web timestamp
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_ProcessClient_ReadyToSendToCCH)

                ' finalise
                result.Finalise(SourceString, ProcTicks, Nothing, Nothing, Nothing, False)

            Catch sqlex As SqlClient.SqlException
                result.Finalise(SourceString, ProcTicks, Nothing, Nothing, sqlex, False)

            Catch ex As Exception
                result.Finalise(SourceString, ProcTicks, Nothing, ex, Nothing, False)

            Finally
                ' include any print statements
                result.Information = _infoMessage

                ' remove event handler
                If DatabaseCommand.Connection IsNot Nothing Then RemoveHandler DatabaseCommand.Connection.InfoMessage, New SqlClient.SqlInfoMessageEventHandler(AddressOf Proc_InfoMessage)

                ' clear cache
                CacheExpiry.ExpireProcessRelatedCache()

                ' dispose connections
                DatabaseConnection?.CloseConn()
                ' The connection is closed and disposed only after the handler has been removed
                ' and the cache has been cleared.
                DatabaseConnection.Dispose()

            End Try

            ' Returned on both success and failure; callers check the result instead of catching
            ' exceptions.
            Return result

        Finally
            ' Pairs with the show called before the database work and runs on every exit from
            ' Execute.
            RENNONOR.HideDALHourGlass?.Invoke()

        End Try

    End Function

    ' captures any print...
    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
        ' Each message is appended on its own line, in the order it arrives.
        _infoMessage.AppendLine(e.Message)
    End Sub

#End Region


End Class

End Namespace
