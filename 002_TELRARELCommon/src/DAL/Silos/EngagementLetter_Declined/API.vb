' Runs a stored procedure that processes one declined engagement letter and returns a ProcResult
' with the timing, any error and the server's informational messages. Execute opens a connection
' and runs the procedure while Proc_InfoMessage collects messages into _infoMessage. Whether or
' not the call succeeded, it then clears, through CacheExpiry, the caches the procedure can
' change.
Imports TELRAREL.Common.DAL.Framework
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.EngagementLetter_Declined
Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    ''' <summary>
    ''' Collects server messages for the current Execute call; it is replaced at the start of each
    ''' call and handed to the result in the Finally block.
    ''' </summary>
    Private _infoMessage As Text.StringBuilder
    Friend Property CacheItemList As Concurrent.BlockingCollection(Of CacheItem) = New Concurrent.BlockingCollection(Of CacheItem)
    Friend Property CacheName As String = "EngagementLetter_Declined"

    ''' <summary>
    ''' True only when exactly one cached item carries this ID; no match or a duplicate gives False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
        Get
            Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
        End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
        _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(
          Optional ByVal EngagementLetterID As Integer? = Nothing) As ProcResult

        Dim Params As New List(Of SqlParameter)
        Dim User As String = Nothing

        Common.Helpers.RENNONOR.LastActivityDateTime() = Date.Now

        Try
            ' The nullable ID goes straight to CreateParameter, so a missing ID is not rejected
            ' here.
            Params.Add(Helpers.ParameterHelper.CreateParameter("EngagementLetterID", SqlDbType.Int, ParameterDirection.Input, EngagementLetterID))

            Dim proc As New ProcResult
            proc.ProcName = "usp_ProcessEngagementLetter_Declined"
            proc.RootName = "EngagementLetter_Declined"
            proc.Parameters = Params
            proc.ProcType = Constants.Enums.ProcType.PROCESS

            Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

            Dim conn As New Connection
            Dim Cmd As New SqlCommand
            Dim StartTicks As Long = Date.Now.Ticks

            _infoMessage = New Text.StringBuilder
            Try
                If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then
                    ' Throwing here sends a failed open to the general catch, so the result
                    ' carries the connection error instead of an exception reaching the caller.
                    Throw New Exception(conn.ConnectionError)
                End If

                Cmd.Connection = conn.Conn
                Cmd.CommandType = CommandType.StoredProcedure
                Cmd.CommandTimeout = Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessEngagementLetter_Declined)
                Cmd.CommandText = proc.ProcName
                Cmd.Parameters.AddRange(Params.ToArray)
                AddHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                Cmd.ExecuteNonQuery()

                proc.Finalise(User, StartTicks)

            Catch ex As SqlException
                proc.Finalise(User, StartTicks, , , ex)

            Catch ex As Exception
                proc.Finalise(User, StartTicks, , ex)

            Finally
                proc.Information = _infoMessage
                ' If opening failed, the command never got a connection, and this check avoids
                ' using Nothing.
                If Not Cmd.Connection Is Nothing Then
                    RemoveHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
                End If

                ' Runs even when the call failed, since the procedure may have changed data before
                ' raising its error.
                CacheExpiry.ExpireProcessRelatedCache()

                conn?.CloseConn()
                conn.Dispose()
            End Try

            Return proc

        Finally
            ' Hides the hourglass on every path, including an exception thrown before the inner
            ' Try.
            Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
        End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
        _infoMessage.AppendLine(e.Message)
    End Sub

End Class
End Namespace
