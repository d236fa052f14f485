' Runs the usp_ProcessProjectEfficiency_Refresh stored procedure as a process that returns no
' rows. The outcome and any server info messages are recorded in a ProcResult. Execute builds the
' parameters, opens a connection with the stored credentials, attaches an InfoMessage handler and
' runs the command. In every case it then detaches the handler, expires process-related cache and
' closes the connection. Failures are passed to ProcResult.Finalise rather than thrown.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Text
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ProjectEfficiency_Refresh

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        Private _infoMessage As StringBuilder
        ''' <summary>
        ''' CacheExists reports True only when exactly one item has the id, so two items sharing an
        ''' id give False.
        ''' </summary>
        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ProjectEfficiency_Refresh"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return Me.CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property


        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' An Optional Boolean defaulting to Nothing is False, so omitting IsOvernight sends 0.
        ''' </summary>
        Public Function Execute(
                        Optional IsOvernight AS Boolean = Nothing, Optional ProjectID AS Integer? = Nothing, 
            Optional OverrideQueryTimeout As Integer? = Nothing) As ProcResult

            Dim CurrentProc As ProcResult
            Dim Params As New List(Of SqlParameter)
            Dim ResultsTable As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now

            Try
                Params.Add(ParameterHelper.CreateParameter("IsOvernight", SqlDbType.Bit, ParameterDirection.Input, IsOvernight))
Params.Add(ParameterHelper.CreateParameter("ProjectID", SqlDbType.Int, ParameterDirection.Input, ProjectID))
                CurrentProc = New ProcResult() With {.ProcName = "usp_ProcessProjectEfficiency_Refresh", .RootName = "ProjectEfficiency_Refresh", .Parameters = Params, .ProcType = Enums.ProcType.PROCESS}
                ' Shown inside the outer Try so the Finally below always hides it, even if
                ' building the parameters fails.
                RENNONOR.ShowDALHourGlass?.Invoke()

                Dim conn As New Connection
                Dim cmd As New SqlCommand
                Dim startTicks As Long = Date.Now.Ticks()
                ' A new buffer for each call keeps one run's messages out of the next run's
                ' ProcResult.
                _infoMessage = New StringBuilder()
                Try
                    'Connect to database
                    If conn.OpenConn(
                            _appDbCredentials.Server, 
                            _appDbCredentials.Database, 
                            _appDbCredentials.UserName, 
                            _appDbCredentials.Password) = False 
                        ' The exception is caught by the general Catch below and reported through
                        ' Finalise along with the connection error text.
                        Throw New Exception(conn.ConnectionError)
                    End If

                    'Setup command
                    cmd.Connection = conn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    ' An override replaces the timeout configured for this procedure, and both are
                    ' in seconds as CommandTimeout expects.
                    cmd.CommandTimeout = If(OverrideQueryTimeout.HasValue,OverrideQueryTimeout,RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessProjectEfficiency_Refresh))
                    cmd.CommandText = CurrentProc.ProcName
                    cmd.Parameters.AddRange(Params.ToArray())
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    'Execute proc
                    cmd.ExecuteNonQuery()
                    ' ResultsTable stays Nothing because ExecuteNonQuery reads no result set. A
                    ' SqlException and other exceptions go in different Finalise positions.
                    CurrentProc.Finalise(ResultsTable, startTicks, Nothing, Nothing, Nothing, False)
                Catch sqlEx As SqlException
                    CurrentProc.Finalise(ResultsTable, startTicks, Nothing, Nothing, sqlEx, False)
                Catch ex As Exception
                    CurrentProc.Finalise(ResultsTable, startTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Set in the Finally so messages gathered before a failure are still returned.
                    CurrentProc.Information = _infoMessage

                    ' cmd.Connection is still Nothing when opening failed, so there is no handler
                    ' to remove.
                    If Not cmd.Connection Is Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Expiry runs whether or not the procedure succeeded.
                    CacheExpiry.ExpireProcessRelatedCache(  )
                    If Not conn Is Nothing Then
                        conn.CloseConn()
                    End If
                    conn.Dispose()
                End Try
            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
            Return CurrentProc
        End Function

        ''' <summary>
        ''' Each server message goes on its own line in the buffer for the current Execute call.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
