' Runs the usp_ProcessExchangeRateImport_DeleteInvalid stored procedure with no parameters and
' returns a ProcResult with its outcome and any informational messages from the server. Execute
' attaches Proc_InfoMessage to the connection's InfoMessage event so that the messages collect in
' _infoMessage. It then copies that buffer into the result and clears the related import caches,
' whether the call succeeded or failed.
Imports System.Collections.Concurrent
Imports System.Data.Common
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ExchangeRateImport_DeleteInvalid
    Public Class API
        Private ReadOnly _appDbCredentials As AppDBCredentials
        ''' <summary>
        ''' Replaced at the start of each Execute and filled by Proc_InfoMessage while the procedure
        ''' runs.
        ''' </summary>
        Private _infoMessage As StringBuilder

        Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
        Friend Property CacheName As String = "ExchangeRateImport_DeleteInvalid"

        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return (From item In CacheItemList Where item.CacheItemID = id).Count = 1
            End Get
        End Property

        ' Constructor
        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

        ' Execute stored procedure 
        Public Function Execute() As ProcResult
            Dim sqlParams As New List(Of SqlParameter) From {
            }

            Dim err As String = Nothing

            RENNONOR.LastActivityDateTime = Date.Now

            Try
                Dim result As New ProcResult With {.ProcName = "usp_ProcessExchangeRateImport_DeleteInvalid", .RootName = "ExchangeRateImport_DeleteInvalid", .Parameters = sqlParams, .ProcType = TELRAREL.Common.DAL.Constants.Enums.ProcType.PROCESS}
                RENNONOR.ShowDALHourGlass?.Invoke
                Dim dbConnection As New Connection
                Dim sqlCmd As New SqlCommand
                Dim startTicks As Long = Date.Now.Ticks

                _infoMessage = New StringBuilder
                Try
                    If Not dbConnection.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
                        Throw New Exception(dbConnection.ConnectionError)
                    Else
                        sqlCmd.Connection = dbConnection.Conn
                        sqlCmd.CommandType = CommandType.StoredProcedure
                        sqlCmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessExchangeRateImport_DeleteInvalid)
                        sqlCmd.CommandText = result.ProcName
                        sqlCmd.Parameters.AddRange(sqlParams.ToArray())
                        ' Attached just before execution so that PRINT and low-severity messages
                        ' from the procedure land in _infoMessage.
                        AddHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                        sqlCmd.ExecuteNonQuery()
                        result.Finalise(err, startTicks)
                    End If
                Catch ex As SqlException
                    result.Finalise(err, startTicks, Sqlex:=ex)
                Catch ex As Exception
                    result.Finalise(err, startTicks, generalex:=ex)
                Finally
                    ' Assigned in Finally so that messages sent before a failure still reach the
                    ' caller.
                    result.Information = _infoMessage
                    ' Connection is set only after a successful open, so this guard skips removal
                    ' when opening failed.
                    If sqlCmd.Connection IsNot Nothing Then
                        RemoveHandler sqlCmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    End If
                    ' Runs on success and failure alike and clears the ExchangeRate_Import,
                    ' ExchangeRate_InvalidImport and ExchangeRate_ValidImport cache lists, so no
                    ' entry cached before the delete remains in them.
                    Silos.ExchangeRateImport_DeleteInvalid.CacheExpiry.ExpireProcessRelatedCache()
                    dbConnection?.CloseConn()
                    dbConnection.Dispose()
                End Try

                Return result
            Finally
                RENNONOR.HideDALHourGlass?.Invoke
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
