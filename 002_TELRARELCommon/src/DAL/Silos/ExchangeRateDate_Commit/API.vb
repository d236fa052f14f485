' Runs the commit stored procedure, which takes no parameters, and returns a ProcResult holding
' timing, any error and every server info message raised during the call. Execute opens a
' connection from the credentials given to the constructor and attaches Proc_InfoMessage, which
' appends to the shared _infoMessage builder. After the call it detaches the handler, clears the
' related caches through CacheExpiry and closes the connection. Hourglass show and hide callbacks
' bracket the whole call.
Imports System.Collections.Concurrent
Imports System.Text
Imports Microsoft.Data

Namespace DAL.Silos.ExchangeRateDate_Commit
Public Class API

    Private ReadOnly _appDbCredentials As DAL.Framework.AppDBCredentials
    ''' <summary>
    ''' Replaced at the start of each Execute and read back in its Finally block, so it only holds
    ''' messages from the latest call.
    ''' </summary>
    Private _infoMessage As StringBuilder
    Friend Property CacheItemList As New BlockingCollection(Of DAL.Framework.CacheItem)
    Friend Property CacheName As String = "ExchangeRateDate_Commit"
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
        Get
            ' True only when exactly one item carries the id; zero matches or duplicates both give
            ' False.
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)
        Me._appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute() As DAL.Framework.ProcResult

        Dim SQLParameters As New List(Of SqlClient.SqlParameter)
        Dim errorInfo As String = Nothing
        Helpers.RENNONOR.LastActivityDateTime = Date.Now

        Try

            Dim procResult As New DAL.Framework.ProcResult With {
                .ProcName = "usp_ProcessExchangeRateDate_Commit",
                .RootName = "ExchangeRateDate_Commit",
                .Parameters = SQLParameters,
                .ProcType = DAL.Constants.Enums.ProcType.PROCESS
                }

            ' The null-conditional call does nothing when no hourglass callback has been set.
            Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New DAL.Framework.Connection
            Dim command As New SqlClient.SqlCommand

            ' Start ticks passed to Finalise so the result can record elapsed time.
            Dim timeStarted As Long = DateTime.Now.Ticks

            _infoMessage = New StringBuilder()
            Try

                ' A failed open is raised as an ordinary Exception, caught by the general Catch
                ' below and recorded in the result rather than thrown to the caller.
                If Not conn.OpenConn( _
                        Me._appDbCredentials.Server, _
                        Me._appDbCredentials.Database, _
                        Me._appDbCredentials.UserName, _
                        Me._appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

                command.Connection = conn.Conn
                command.CommandType = CommandType.StoredProcedure
                command.CommandTimeout = Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessExchangeRateDate_Commit)
                command.CommandText = procResult.ProcName
                command.Parameters.AddRange(SQLParameters.ToArray)
                ' Attached before ExecuteNonQuery so that messages the procedure emits while it
                ' runs reach _infoMessage.
                AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                command.ExecuteNonQuery()
                ' Outside web mode, an expiry marker is saved for this procedure after it
                ' succeeds.
                If Not Helpers.RENNONOR.IsWeb Then Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_ProcessExchangeRateDate_Commit)
                procResult.Finalise(errorInfo, timeStarted)

            Catch ex As SqlClient.SqlException
                ' SqlException must be caught before Exception because it derives from it; it goes
                ' into a different Finalise argument slot.
                procResult.Finalise(errorInfo, timeStarted, , , ex)
            Catch ex As Exception
                procResult.Finalise(errorInfo, timeStarted, , ex)
            Finally
                ' Set in Finally so that messages gathered before a failure still reach the
                ' caller.
                procResult.Information = _infoMessage
                If command.Connection IsNot Nothing Then RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage
                ' Related caches are cleared whether or not the procedure succeeded.
                CacheExpiry.ExpireProcessRelatedCache()
                If conn IsNot Nothing Then conn.CloseConn()
                conn.Dispose()
            End Try

            Return procResult

        Finally
            ' The hourglass is hidden even when the inner Finally throws.
            Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlClient.SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
