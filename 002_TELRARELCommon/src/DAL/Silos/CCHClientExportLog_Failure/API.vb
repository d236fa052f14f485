' Runs the stored procedure that records a client export failure, passing an export log ID and an
' error message, and returns a ProcResult. Execute opens a connection and hooks Proc_InfoMessage
' so that server info messages collect in a builder. It then runs the procedure without reading
' rows and records success, or the caught exception, through Finalise. Its Finally block attaches
' the collected messages, unhooks the handler when a connection was set, asks CacheExpiry to
' expire related cache and closes the connection, whether or not the call succeeded.
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports System.Text
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.CCHClientExportLog_Failure

#Region "API"

    Public Class API

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Reset at the start of each Execute and filled by Proc_InfoMessage while the procedure
        ''' runs. It is held at instance level so the event handler can reach it.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)
        Friend Property CacheName As String = "CCHClientExportLog_Failure"

        ''' <summary>
        ''' True only when exactly one item has this ID, so a duplicate ID gives False.
        ''' </summary>
        Default Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1)
            End Get
        End Property

        Public Function Execute(Optional ClientExportLogID As Integer? = Nothing,
                                Optional ErrorMessage As String = Nothing) As ProcResult
            Dim parameters As New List(Of SqlParameter)
            Dim methodToCache As String = Nothing
            RENNONOR.LastActivityDateTime = DateTime.Now

            Try

                parameters.Add(ParameterHelper.CreateParameter("ClientExportLogID", SqlDbType.Int, ParameterDirection.Input, ClientExportLogID))
                parameters.Add(ParameterHelper.CreateParameter("ErrorMessage", SqlDbType.VarChar, ParameterDirection.Input, ErrorMessage))

                Dim result As New ProcResult With {
                    .ProcName = "usp_ProcessCCHClientExportLog_Failure",
                    .RootName = "CCHClientExportLog_Failure",
                    .Parameters = parameters,
                    .ProcType = ProcType.PROCESS
                }

                RENNONOR.ShowDALHourGlass?.Invoke()
                Dim conn As New Connection
                Dim cmd As New SqlCommand
                Dim startTimeTicks = DateTime.Now.Ticks
                _infoMessage = New StringBuilder

                Try
                    If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                        cmd.Connection = conn.Conn
                        cmd.CommandType = CommandType.StoredProcedure
                        cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessCCHClientExportLog_Failure)
                        cmd.CommandText = result.ProcName
                        cmd.Parameters.AddRange(parameters.ToArray)
                        ' Hooked only after the connection opens, so informational messages the
                        ' server sends during this call go into _infoMessage.
                        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                        cmd.ExecuteNonQuery()

                        ' Only non-web callers record the change through DBWebCacheExpiry, and
                        ' only after ExecuteNonQuery returned without throwing.
                        If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_ProcessCCHClientExportLog_Failure)
                        result.Finalise(methodToCache, startTimeTicks, Nothing, Nothing, Nothing, False)

                    Else

                        Throw New Exception(conn.ConnectionError)

                    End If

                Catch ex As SqlException
                    result.Finalise(methodToCache, startTimeTicks, Nothing, Nothing, ex, False)
                Catch ex As Exception
                    result.Finalise(methodToCache, startTimeTicks, Nothing, ex, Nothing, False)
                Finally
                    ' Runs on both success and failure, so the result keeps any messages received
                    ' before an error.
                    result.Information = _infoMessage
                    ' cmd.Connection stays Nothing when OpenConn failed, and then there is no
                    ' handler to remove.
                    If Not cmd.Connection Is Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    ' Related cache is expired even when the procedure failed.
                    CacheExpiry.ExpireProcessRelatedCache()
                    If conn IsNot Nothing Then conn.CloseConn()
                    conn.Dispose()
                End Try

                Return result
            Finally
                ' Hides the hourglass on every exit path, including an exception thrown while the
                ' parameters are built.
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try
        End Function

        Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
            _infoMessage.AppendLine(e.Message)
        End Sub

    End Class

#End Region

End Namespace
