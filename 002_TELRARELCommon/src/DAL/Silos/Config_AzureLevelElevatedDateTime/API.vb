' Runs the usp_System_ProcessConfig_AzureLevelElevatedDateTime stored procedure with an IsElevated
' flag and returns the outcome as a ProcResult. Execute opens a connection from the stored
' credentials and runs the procedure as a non-query. While it runs, server information messages
' are gathered into an instance StringBuilder through Proc_InfoMessage. Success, or the caught SQL
' or general exception, goes to ProcResult.Finalise. After either outcome the handler is detached,
' process-related cache is expired and the connection is closed, while the hourglass callbacks
' bracket the whole call.
Imports System
Imports System.Collections.Generic
Imports System.Text
Imports Microsoft.Data
Imports TELRAREL.Common.DAL.Framework

Namespace DAL.Silos.Config_AzureLevelElevatedDateTime

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Recreated by each Execute before the command runs, and filled by Proc_InfoMessage until
        ''' the handler is removed.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "Config_AzureLevelElevatedDateTime"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                ' True only when exactly one item has the ID, so both no match and duplicates give
                ' False.
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Public Function Execute(Optional IsElevated As Boolean = False) As ProcResult

            Dim resultData = New List(Of SqlClient.SqlParameter)()
            ' Stays Nothing, and Finalise receives it unchanged in every branch.
            Dim sessionCode As String = Nothing

            ' The activity time is stamped before any work, so it is set even when the call later
            ' fails.
            TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                ' set the required params
                resultData.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("IsElevated", SqlDbType.Bit, ParameterDirection.Input, IsElevated))

                Dim procResult As New ProcResult With {
                    .ProcName = "usp_System_ProcessConfig_AzureLevelElevatedDateTime",
                    .RootName = "Config_AzureLevelElevatedDateTime",
                    .Parameters = resultData,
                    .ProcType = TELRAREL.Common.DAL.Constants.Enums.ProcType.PROCESS
                }

                ' The null-conditional call skips this step when no callback is set, and the outer
                ' Finally hides the hourglass again.
                TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

                Dim dalConn As New Connection
                Dim sqlComm As New SqlClient.SqlCommand

                ' Taken before the connection opens and passed to Finalise in every branch.
                Dim startTicks As Long = DateTime.Now.Ticks

                _infoMessage = New StringBuilder
                Try

                    ' Database connection
                    If dalConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                        ' A failed open becomes a general exception, which is caught below and
                        ' reported through Finalise rather than thrown to the caller.
                        Throw New Exception(dalConn.ConnectionError)
                    End If

                    ' Assign connection
                    sqlComm.Connection = dalConn.Conn

                    ' Define command type
                    sqlComm.CommandType = CommandType.StoredProcedure

                    ' set timeout
                    sqlComm.CommandTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_System_ProcessConfig_AzureLevelElevatedDateTime)

                    ' S.P name
                    sqlComm.CommandText = procResult.ProcName

                    ' Parameters
                    sqlComm.Parameters.AddRange(resultData.ToArray())

                    ' Execute sql command
                    ' Server PRINT and low-severity messages arrive through InfoMessage and end up
                    ' in procResult.Information.
                    AddHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' No result set is read, so the outcome is only success or an exception plus
                    ' the collected messages.
                    sqlComm.ExecuteNonQuery()

                    ' Save Web Cache expiry
                    If TELRAREL.Common.Helpers.RENNONOR.IsWeb = False Then
                        ' Only non-web callers save the web cache expiry, and only after the
                        ' procedure has succeeded.
                        TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_System_ProcessConfig_AzureLevelElevatedDateTime)
                    End If

                    procResult.Finalise(sessionCode, startTicks, Nothing, Nothing, Nothing, False)

                Catch sqlEx As SqlClient.SqlException
                    ' SQL errors are caught before the general handler, so Finalise gets them in
                    ' the SQL exception argument.
                    procResult.Finalise(sessionCode, startTicks, Nothing, Nothing, sqlEx, False)
                Catch exc As Exception
                    procResult.Finalise(sessionCode, startTicks, Nothing, exc, Nothing, False)
                Finally
                    ' Assigned in Finally so that messages collected before a failure still reach
                    ' the result.
                    procResult.Information = _infoMessage
                    If sqlComm.Connection IsNot Nothing Then
                        ' Detaching stops later messages on this connection from reaching the
                        ' builder.
                        RemoveHandler sqlComm.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If

                    ' Process-related cache is expired after success and failure alike.
                    CacheExpiry.ExpireProcessRelatedCache()

                    If dalConn IsNot Nothing Then
                        dalConn.CloseConn()
                    End If

                    dalConn.Dispose()

                End Try

                ' Database errors come back inside procResult rather than as thrown exceptions.
                Return procResult

            Finally
                ' Hides the hourglass even when Execute throws.
                TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
            ' Each message is added on its own line, in arrival order.
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

End Namespace
