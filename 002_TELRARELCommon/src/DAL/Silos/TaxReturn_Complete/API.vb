' Runs the usp_ProcessTaxReturn_Complete stored procedure for one tax return, optionally as an
' undo, and wraps the outcome in a ProcResult. Execute first builds the parameters, loads the tax
' return's cached record and records its inputs in a change logger. It then opens a connection
' with the stored credentials and runs the procedure. Server info messages reach Proc_InfoMessage
' and are collected in a StringBuilder that Execute replaces before each run and copies into the
' result. Afterwards process-related cache is expired and, if change logging is on and the run
' succeeded, a change-log entry is saved.
Imports System.Text
Imports Microsoft.Data
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_Complete
    Partial Public Class API

        Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
        ''' <summary>
        ''' Filled by Proc_InfoMessage while a single Execute call runs, and replaced at the start
        ''' of each call.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Public Sub New(appDbCredentials As DAL.Framework.AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional TaxReturnID As Integer? = Nothing,
                                Optional Undo As Boolean = False,
                                Optional ClientID As Integer? = Nothing) As Framework.ProcResult

            Dim sqlParams As New List(Of SqlClient.SqlParameter)
            Dim userCode As String = Nothing
            ' Read once at the start, so the change-log decision in the Finally block uses the
            ' value from when the call began.
            Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
            RENNONOR.LastActivityDateTime = DateTime.Now

            Dim rslt As DAL.Framework.ProcResult

            Try

                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
                sqlParams.Add(Helpers.ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

                rslt = New Framework.ProcResult With {
                    .ProcName = "usp_ProcessTaxReturn_Complete",
                    .RootName = "TaxReturn_Complete",
                    .Parameters = sqlParams,
                    .ProcType = DAL.Constants.Enums.ProcType.PROCESS
                }

                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim chgLogger As New Helpers.ChangeLogHelper(False, False, True)
                Dim tofield As Common.DAL.Framework.CacheItem

                ' Fetched before the procedure runs so that the change-log entry can carry the
                ' return's full name from its first row.
                tofield = RENNONOR.DataLayer.TaxReturn.Get(TaxReturnID)


                Dim sendToClientID As Integer? = Nothing
                Dim subPageCode As String = Nothing

                ' Adds both inputs to chgLogger.ChangeText, which is saved only after a successful
                ' run.
                chgLogger.Compare("TaxReturnID", TaxReturnID, Nothing, Nothing, Nothing, False)
                chgLogger.Compare("Undo", Undo, False, Nothing, Nothing, False)

                Dim conn As New DAL.Framework.Connection
                Dim cmd As New SqlClient.SqlCommand
                ' The same start value goes to every Finalise call, so each outcome is measured
                ' from this point.
                Dim start As Long = DateTime.Now.Ticks

                _infoMessage = New StringBuilder
                Try

                    ' A failed open becomes an exception so the general catch finalises it as a
                    ' failure carrying the connection error text.
                    If conn.OpenConn(_appDbCredentials.Server,
                                     _appDbCredentials.Database,
                                     _appDbCredentials.UserName,
                                     _appDbCredentials.Password) = False Then Throw New Exception(conn.ConnectionError)

                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessTaxReturn_Complete)
                    cmd.CommandText = rslt.ProcName
                    cmd.Parameters.AddRange(sqlParams.ToArray)

                    ' Attached before the procedure executes so its messages are captured, and
                    ' detached again in the Finally block.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    cmd.ExecuteNonQuery()

                    If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_ProcessTaxReturn_Complete)

                    rslt.Finalise(userCode, start, Nothing, Nothing, Nothing, False)


                Catch sqlEx As SqlClient.SqlException

                    ' SqlException is caught ahead of Exception so SQL errors go to Finalise in
                    ' their own argument slot.
                    rslt.Finalise(userCode, start, Nothing, Nothing, sqlEx, False)

                Catch ex As Exception

                    rslt.Finalise(userCode, start, Nothing, ex, Nothing, False)

                Finally

                    ' Set in Finally so that messages gathered before a failure are still
                    ' returned.
                    rslt.Information = _infoMessage

                    ' The connection is Nothing when the open failed before cmd.Connection was
                    ' assigned.
                    If Not cmd.Connection Is Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Runs on every path, whether or not the procedure succeeded.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If hasChangeLog AndAlso rslt.Success Then
                        ' The null-conditional gives Nothing for the name when SafeRows(0) returns
                        ' Nothing.
                        RENNONOR.DataLayer.ChangeLog.Save(Nothing,
                                                      4,
                                                      chgLogger.ChangeText,
                                                      TaxReturnID,
                                                      tofield.Data.SafeRows(0)?.Field(Of String)(Silos.TaxReturn.Fields.TAXRETURNFULLNAME),
                                                      sendToClientID, subPageCode, Constants.Enums.DBChangeLogKey.TaxReturn_Complete, Nothing, Nothing, Nothing)
                    End If

                    If Not conn Is Nothing Then conn.CloseConn()
                    conn.Dispose()

                End Try


            Finally
                ' Placed in the outer Finally so the hourglass shown earlier is cleared on every
                ' path.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

            Return rslt

        End Function

        ''' <summary>
        ''' Appends one line for each info message the connection raises during Execute.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "TaxReturn_Complete"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has this id. With no match or with two items
                ' sharing id 5, CacheExists(5) is False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

    End Class
End Namespace
