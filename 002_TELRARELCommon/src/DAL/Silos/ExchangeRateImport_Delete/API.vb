' Runs the stored procedure usp_ProcessExchangeRateImport_Delete with no parameters and reports
' the outcome as a Framework.ProcResult. Execute opens a connection from the credentials given to
' the constructor, attaches Proc_InfoMessage so server messages collect in _infoMessage, runs the
' command, and passes either success or the caught exception to Finalise. Whatever happens, the
' Finally block attaches the collected messages to the result, detaches the handler, clears the
' import, invalid-import and valid-import caches through CacheExpiry.ExpireProcessRelatedCache,
' and closes the connection.
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data

Namespace DAL.Silos.ExchangeRateImport_Delete
    Public Class API
#Region "Initialise Connection String and Last Data Check"
        Private ReadOnly _appDbCredentials As Framework.AppDBCredentials
        ''' <summary>
        ''' Replaced with a new builder at the start of each Execute, so ProcResult.Information
        ''' carries only the messages raised during that run.
        ''' </summary>
        Private _infoMessage As Text.StringBuilder

        Sub New(appDbCredentials As Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub
#End Region

        ''' <summary>Execute this process</summary>
        Public Function Execute() As Framework.ProcResult
            ' Setup parameters (if any) and information about this process
            Dim SQLParameters As New List(Of SqlClient.SqlParameter)

            ' Create name for return data object (if there is one)
            Dim ExpectedReturnDataTableName As String = Nothing

            ' Record date of last activity
            RENNONOR.LastActivityDateTime = DateTime.Now

            ' The outer Try exists so HideDALHourGlass runs on every exit from Execute, including
            ' an exception while the result is being built.
            Try
                Dim ProcResult As New Framework.ProcResult With {
                .ProcName = "usp_ProcessExchangeRateImport_Delete",
                .RootName = "ExchangeRateImport_Delete",
                .Parameters = SQLParameters,
                .ProcType = DAL.Constants.Enums.ProcType.PROCESS}

                RENNONOR.ShowDALHourGlass?.Invoke()

                ' Connect to the Database
                Dim DBConn As New Framework.Connection
                Dim comm As New SqlClient.SqlCommand
                Dim startquerytimer As Long = DateTime.Now.Ticks
                _infoMessage = New Text.StringBuilder
                Try
                    ' A failed open becomes an exception carrying ConnectionError, so it is
                    ' reported through the general catch branch rather than returned directly.
                    If Not DBConn.OpenConn(_appDbCredentials.Server,
                                           _appDbCredentials.Database,
                                           _appDbCredentials.UserName,
                                           _appDbCredentials.Password) Then Throw New Exception(DBConn.ConnectionError)

                    comm.Connection = DBConn.Conn
                    comm.CommandType = CommandType.StoredProcedure
                    comm.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessExchangeRateImport_Delete)
                    comm.CommandText = ProcResult.ProcName

                    comm.Parameters.AddRange(SQLParameters.ToArray)

                    ' Informational messages from the server, such as PRINT output, raise
                    ' InfoMessage on the connection, and Proc_InfoMessage appends each one to
                    ' _infoMessage.
                    AddHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    ' No Stored Proc return data is expected
                    comm.ExecuteNonQuery()

                    ProcResult.Finalise(ExpectedReturnDataTableName, _
                                         startquerytimer, Nothing, _
                                         Nothing, _
                                         Nothing, _
                                         False)
                Catch ex As SqlClient.SqlException
                    ' A SqlException goes in Finalise's fifth argument and any other exception in
                    ' the fourth, so callers can tell database errors from connection or setup
                    ' failures.
                    ProcResult.Finalise(ExpectedReturnDataTableName, _
                                         startquerytimer, Nothing, _
                                         Nothing, _
                                         ex, _
                                         False)
                Catch ex As Exception
                    ProcResult.Finalise(ExpectedReturnDataTableName, _
                                         startquerytimer, Nothing, _
                                         ex, Nothing,
                                         False)
                Finally
                    ProcResult.Information = _infoMessage
                    ' comm.Connection is still Nothing when OpenConn failed, so the check avoids
                    ' RemoveHandler on a missing connection; detaching stops the connection from
                    ' calling back into this instance.
                    If comm.Connection IsNot Nothing Then RemoveHandler comm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Runs even when the procedure failed, so the three import caches are cleared
                    ' whether or not the delete completed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If DBConn IsNot Nothing Then DBConn.CloseConn()
                    DBConn.Dispose()
                End Try

                Return ProcResult
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

#Region "Locks and Cache"
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "ExchangeRateImport_Delete"

        Default Public ReadOnly Property CacheExists(id As Int64) As Boolean
            Get
                ' True only when exactly one cached item has this id; no match or two items
                ' sharing the id both give False. Being Default, it can be read as api(id).
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property
#End Region

    End Class

End Namespace
