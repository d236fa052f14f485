' Runs usp_ProcessLegacyProject_CanNotBeConverted for one legacy project with an Undo flag and
' reports the outcome as a ProcResult rather than returning rows. Execute opens a connection from
' the stored credentials and listens to the connection's InfoMessage event, so server messages
' collect in _infoMessage. It then executes the procedure without reading any result set. In its
' Finally it attaches the collected messages to the result, detaches the handler and calls
' CacheExpiry.ExpireProcessRelatedCache. When RENNONOR.IsWeb is False, it also saves a
' cache-expiry entry for the procedure after a successful run.
Imports System.Text
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.LegacyProject_CanNotBeConverted

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ''' <summary>
        ''' Collects server messages for the current Execute; it is replaced at the start of each
        ''' call and read in that call's Finally.
        ''' </summary>
        Private _infoMessage As StringBuilder
        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "LegacyProject_CanNotBeConverted"

        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
            End Get
        End Property

        ''' <summary>
        ''' Sends LegacyProjectID as Int and Undo as Bit; the default Undo of False is sent
        ''' explicitly, not omitted.
        ''' </summary>
        Public Function Execute(Optional LegacyProjectID As Integer? = Nothing, Optional Undo As Boolean = False) As ProcResult

            Dim Parameters As New List(Of SqlParameter)

            Dim infoMessage As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now
            Try

                ' Built before the ProcResult so that Response.Parameters lists the same values
                ' that are sent to the server.
                Parameters.Add(CreateParameter("LegacyProjectID", SqlDbType.Int, ParameterDirection.Input, LegacyProjectID))
                Parameters.Add(CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

                Dim Response As New ProcResult With {
                    .ProcName = "usp_ProcessLegacyProject_CanNotBeConverted",
                    .RootName = "LegacyProject_CanNotBeConverted",
                    .Parameters = Parameters,
                    .ProcType = ProcType.PROCESS
                }

                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim Conn As New Connection
                Dim cmd As New SqlCommand
                Dim startDateTime = Date.Now.Ticks
                _infoMessage = New StringBuilder
                Try
                    If Conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        cmd.Connection = Conn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessLegacyProject_CanNotBeConverted)
                        cmd.CommandText = Response.ProcName
                        cmd.Parameters.AddRange(Parameters.ToArray)
                        ' Attached before execution so that messages raised while the procedure
                        ' runs reach Proc_InfoMessage.
                        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                        cmd.ExecuteNonQuery()
                        ' Reached only after ExecuteNonQuery returned without error.
                        If Not RENNONOR.IsWeb Then
                            RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_ProcessLegacyProject_CanNotBeConverted)
                        End If
                        Response.Finalise(infoMessage, startDateTime)
                    Else
                        Throw New Exception(Conn.ConnectionError)
                    End If
                Catch sex As SqlException
                    Response.Finalise(infoMessage, startDateTime, sqlEx:=sex)
                Catch ex As Exception
                    Response.Finalise(infoMessage, startDateTime, ex:=ex)
                Finally
                    ' Set on success and on failure, so messages raised before an error are still
                    ' returned.
                    Response.Information = _infoMessage
                    ' The command's Connection stays Nothing when OpenConn fails, because it is
                    ' assigned only after a successful open; in that case no handler was added.
                    If cmd.Connection IsNot Nothing Then
                        RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Placed in Finally, so it runs even when the procedure failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    Conn?.CloseConn()
                    Conn.Dispose()

                End Try
                Return Response

            Finally
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        ''' <summary>
        ''' Appends each server message on its own line.
        ''' </summary>
        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class
End Namespace
