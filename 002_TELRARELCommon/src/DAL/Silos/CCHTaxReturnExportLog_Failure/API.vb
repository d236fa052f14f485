' Records a CCH tax return export failure by running usp_ProcessCCHTaxReturnExportLog_Failure with
' an error message and an export-log id, and returns a ProcResult. Execute builds the parameters,
' opens a Connection and collects server info messages through Proc_InfoMessage into the shared
' _infoMessage buffer. It then runs the procedure and reads the id back from its in-out parameter.
' Whatever the outcome, the Finally block attaches the gathered messages, detaches the handler,
' expires related cache and closes the connection.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Data
Imports System.Text
Imports System.Collections.Concurrent

Namespace DAL.Silos.CCHTaxReturnExportLog_Failure
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Replaced with a new builder at the start of each Execute and assigned to the result's
    ''' Information.
    ''' </summary>
    Private _infoMessage As StringBuilder

    Friend Property CacheItemList As BlockingCollection(Of CacheItem) = New BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "CCHTaxReturnExportLog_Failure"

    Default ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return (CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1)
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional ByVal ErrorMessage As String = Nothing,
                            Optional ByVal TaxReturnExportLogID As Integer? = Nothing) As Framework.ProcResult
        Dim params As New List(Of SqlParameter)
        Dim user As String = Nothing

        RENNONOR.LastActivityDateTime = Date.Now

        Try
            params.Add(ParameterHelper.CreateParameter("ErrorMessage", SqlDbType.VarChar, ParameterDirection.Input, ErrorMessage))
            ' In-out so the procedure can send an id back, which is read after execution.
            params.Add(ParameterHelper.CreateParameter("TaxReturnExportLogID", SqlDbType.Int, ParameterDirection.InputOutput, TaxReturnExportLogID))
            Dim result As New ProcResult With {
                            .ProcName = "usp_ProcessCCHTaxReturnExportLog_Failure",
                            .RootName = "CCHTaxReturnExportLog_Failure",
                            .Parameters = params,
                            .ProcType = Constants.Enums.ProcType.PROCESS}

            RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn = New Connection()
            Dim cmd = New SqlCommand()
            Dim sw = Date.Now.Ticks
            _infoMessage = New StringBuilder
            Try
                If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then

                    Throw New Exception(conn.ConnectionError)
                End If
                cmd.Connection = conn.Conn
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessCCHTaxReturnExportLog_Failure)
                cmd.CommandText = result.ProcName
                cmd.Parameters.AddRange(params.ToArray)

                ' Attached before execution so that informational messages raised by the procedure
                ' are collected.
                AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                cmd.ExecuteNonQuery()

                ' A database null becomes Nothing; any other value is converted to Integer?.
                If cmd.Parameters("@TaxReturnExportLogID").Value Is DBNull.Value Then
                    result.ReturnValue = Nothing
                Else
                    result.ReturnValue = CType(cmd.Parameters("@TaxReturnExportLogID").Value, Integer?)
                End If

                ' The web cache expiry is saved only when not running as web, and only after the
                ' procedure has returned without error.
                If Not RENNONOR.IsWeb Then RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_ProcessCCHTaxReturnExportLog_Failure)

                result.Finalise(user, sw)
            Catch sqlex As SqlException
                result.Finalise(user, sw, sqlex:=sqlex)
            Catch ex As Exception
                result.Finalise(user, sw, ex:=ex)
            Finally
                ' Set in Finally so that messages gathered before a failure still reach the
                ' caller.
                result.Information = _infoMessage

                If cmd.Connection IsNot Nothing Then
                    RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' Runs after success and failure alike.
                CacheExpiry.ExpireProcessRelatedCache()

                If conn IsNot Nothing Then
                    conn.CloseConn()
                End If
                conn.Dispose()
            End Try

            Return result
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
