' Runs a parameterless validation stored procedure and returns a ProcResult whose Information
' holds the informational messages the server sent during the call. Execute creates a new
' _infoMessage builder and hooks Proc_InfoMessage to the connection's InfoMessage event before
' executing. Its Finally copies the builder into the result, unhooks the handler, calls
' ExpireProcessRelatedCache and closes the connection. Database and connection errors are recorded
' on the result rather than thrown.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.ExchangeRateDateImport_Validate
    Public Class API

#Region " Members "

        Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)

        Friend Property CacheName As String = "ExchangeRateDateImport_Validate"

        Private ReadOnly _appDbCredentials As AppDBCredentials

        ''' <summary>
        ''' Replaced at the start of each Execute and handed to that call's result, so each result
        ''' keeps its own builder.
        ''' </summary>
        Private _infoMessage As System.Text.StringBuilder

#End Region

#Region " Properties "


        ''' <summary>
        ''' True only when exactly one cached item has the given ID.
        ''' </summary>
        Public ReadOnly Property CacheExists(id As Long) As Boolean
            Get
                Return Me.CacheItemList.Where(Function(item As CacheItem) item.CacheItemID = id).Count = 1
            End Get
        End Property

#End Region

#Region " Constructors "

        Public Sub New(appDbCredentials As AppDBCredentials)
            _appDbCredentials = appDbCredentials
        End Sub

#End Region

#Region " Methods "

        Public Function Execute() As ProcResult

            Dim parameters As New List(Of SqlParameter)
            Dim successMessage As String = Nothing
            RENNONOR.LastActivityDateTime = Date.Now

            ' ======================
            Try
                ' ======================

                Dim returnValue = New ProcResult With {
                    .ProcName = "usp_ProcessExchangeRateDateImport_Validate",
                    .RootName = "ExchangeRateDateImport_Validate",
                    .Parameters = parameters,
                    .ProcType = ProcType.PROCESS
                }
                RENNONOR.ShowDALHourGlass?.Invoke()

                ' ----------------------------------------------------------------------
                Dim cn As New Connection
                Dim cmd As New SqlCommand

                Dim startTick As Long = DateTime.Now.Ticks

                ' Created before the Try so that the Finally can always assign it to the result,
                ' even when OpenConn fails.
                _infoMessage = New System.Text.StringBuilder
                Try

                    ' ----------------------------------------------------------------------
                    If Not cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New System.Exception(cn.ConnectionError)

                    cmd.Connection = cn.Conn
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessExchangeRateDateImport_Validate)
                    cmd.CommandText = returnValue.ProcName
                    cmd.Parameters.AddRange(parameters.ToArray)

                    ' Informational messages, such as PRINT output, arrive through this event
                    ' rather than as exceptions. The handler is attached only after the connection
                    ' is assigned.
                    AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

                    cmd.ExecuteNonQuery()

                    returnValue.Finalise(successMessage, startTick)

                Catch dbEx As SqlException
                    ' Just assign the *dbEx* to success (rather than *return value*) reflecting failure
                    returnValue.Finalise(errorMessage:=successMessage, startTick:=startTick, sqlException:=dbEx)

                Catch ex As System.Exception
                    ' Just assign the *ex* to success (rather than *return value*) reflecting failure
                    returnValue.Finalise(errorMessage:=successMessage, startTick:=startTick, ex:=ex)

                Finally
                    returnValue.Information = _infoMessage
                    ' When OpenConn fails, the exception is thrown before the connection is
                    ' assigned, so cmd.Connection is still Nothing and the handler is not removed.
                    If cmd.Connection IsNot Nothing Then RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                    CacheExpiry.ExpireProcessRelatedCache()
                    If cn IsNot Nothing Then cn.CloseConn()
                    cn.Dispose()
                End Try

                Return returnValue

                ' ======================
            Finally
                ' ======================
                RENNONOR.HideDALHourGlass?.Invoke()
            End Try

        End Function

        Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
            ' Appends each server message on its own line; this depends on Execute having created
            ' the builder first.
            _infoMessage.AppendLine(e.Message)
        End Sub

#End Region

    End Class
End Namespace
