' Runs the team leave approval procedure for one TeamLeaveID, or its reversal when Undo is True,
' and returns a ProcResult. Messages the server raises while the procedure runs are caught through
' the connection's InfoMessage event. They collect in a StringBuilder that becomes the result's
' Information. The handler is attached just before execution and removed in Finally, after which
' the process-related caches are cleared and the connection closed whether or not the call
' succeeded.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.TeamLeave_Approve

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials

    ''' <summary>
    ''' Execute neither reads nor writes this list; CacheExists looks in it for exactly one entry
    ''' with the given id.
    ''' </summary>
    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of Framework.CacheItem)
    Friend Property CacheName As String = "TeamLeave_Approve"

    Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return (From item In CacheItemList Where item.CacheItemID = id Select item).Count = 1
      End Get
    End Property

    Public Sub New(ByVal appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional ByVal TeamLeaveID As Integer? = Nothing, Optional Undo As Boolean = False) As ProcResult

      Dim SQLParameters As New List(Of SqlParameter)
      Dim ErrorString As String = Nothing

      RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        SQLParameters.Add(ParameterHelper.CreateParameter("TeamLeaveID", SqlDbType.Int, ParameterDirection.Input, TeamLeaveID))
        SQLParameters.Add(ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))

        Dim returnProcResult As New ProcResult With {.ProcName = "usp_ProcessTeamLeave_Approve", .RootName = "TeamLeave_Approve", .Parameters = SQLParameters, .ProcType = Constants.Enums.ProcType.PROCESS}

        RENNONOR.ShowDALHourGlass?.Invoke()

        Dim cn As New Connection
        Dim cmd As New SqlCommand
        Dim StartTicks As Long = DateTime.Now.Ticks

        ' A new builder for each call keeps messages from earlier calls out of this result. It is
        ' an instance field so that the event handler can reach it.
        _infoMessage = New System.Text.StringBuilder
        Try

          If Not (cn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password)) Then
            Throw New Exception(cn.ConnectionError)
          End If

          cmd.Connection = cn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessTeamLeave_Approve)
          cmd.CommandText = returnProcResult.ProcName
          cmd.Parameters.AddRange(SQLParameters.ToArray)

          ' Hooked onto the connection just before execution so that server messages raised by the
          ' procedure are collected.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()

          returnProcResult.Finalise(ErrorString, StartTicks)

        Catch ex As SqlException

          returnProcResult.Finalise(ErrorString, StartTicks, , , ex)

        Catch ex As Exception

          returnProcResult.Finalise(ErrorString, StartTicks, , ex)

        Finally

          ' Assigned before cleanup so that messages gathered before a failure are still returned.
          returnProcResult.Information = _infoMessage
          ' The connection is assigned only after OpenConn succeeds, so after a failed open it is
          ' Nothing and no handler was ever added.
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If

          ' Cleared whether or not the procedure succeeded.
          CacheExpiry.ExpireProcessRelatedCache()

          If (cn IsNot Nothing) Then
            cn.CloseConn()
          End If
          cn.Dispose()

        End Try

        Return returnProcResult

      Finally
        RENNONOR.HideDALHourGlass?.Invoke()
      End Try

    End Function

    Private _infoMessage As Text.StringBuilder
    ''' <summary>
    ''' Adds each server message on its own line.
    ''' </summary>
    Private Sub Proc_InfoMessage(sender As Object, e As Microsoft.Data.SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

End Namespace
