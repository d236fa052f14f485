' Runs the stored procedure usp_ProcessProjectPrice_Insert for an optional calendar year and
' reports the outcome as a ProcResult rather than throwing. Execute opens a connection from the
' stored credentials, and Proc_InfoMessage gathers the server info messages into a StringBuilder.
' Success or the caught exception is recorded through Finalise. Whatever the outcome, Execute
' attaches the messages, expires the caches that depend on project prices, closes the connection
' and hides the hourglass.
Imports Microsoft.Data.SqlClient
Imports System.Runtime.CompilerServices.IndexerNameAttribute
Imports System.Text
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ProjectPrice_Insert

Public Class API

  Private ReadOnly _appDbCredentials As AppDBCredentials
  Private _infoMessage As StringBuilder

  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "ProjectPrice_Insert"

  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  ''' <summary>
  ''' True only when exactly one cached item has the id, so either no match or duplicate matches
  ''' give False.
  ''' </summary>
  Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count() = 1
    End Get
  End Property

  Public Function Execute(Optional ByVal CalendarYear As Integer? = Nothing) As ProcResult

    Dim ParamList As New List(Of SqlParameter)
    Dim lastrowversion As String = Nothing

    RENNONOR.LastActivityDateTime = DateTime.Now()

    Try

      'Add Parameters in the same order as the Proc
      ParamList.Add(ParameterHelper.CreateParameter("CalendarYear", SqlDbType.Int, ParameterDirection.Input, CalendarYear))

      Dim prc As New ProcResult With {.ProcName = "usp_ProcessProjectPrice_Insert", _
                                      .RootName = "ProjectPrice_Insert", _
                                      .Parameters = ParamList, _
                                      .ProcType = Constants.Enums.ProcType.PROCESS}

      RENNONOR.ShowDALHourGlass?.Invoke()

      Dim dbc As New TELRAREL.Common.DAL.Framework.Connection
      Dim cmd As New SqlCommand()
      Dim startTicks As Long = DateTime.Now().Ticks()
      Try

        ' Reset on each call before the handler is attached, so Proc_InfoMessage appends only the
        ' messages from this run.
        _infoMessage = New StringBuilder()

        ' A failed open is turned into an exception, which the generic Catch below records in the
        ' result.
        If Not dbc.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(dbc.ConnectionError)
        End If

        cmd.Connection = dbc.Conn
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessProjectPrice_Insert)
        cmd.CommandText = prc.ProcName

        cmd.Parameters.AddRange(ParamList.ToArray)

        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        cmd.ExecuteNonQuery()

        prc.Finalise(lastrowversion, startTicks)

      Catch sqlex As SqlException
        ' Errors are recorded on the result instead of propagating, so callers must inspect the
        ' returned ProcResult.
        prc.Finalise(lastrowversion, startTicks, Nothing, Nothing, sqlex)
      Catch ex As Exception
        prc.Finalise(lastrowversion, startTicks, Nothing, ex)
      Finally

        prc.Information = _infoMessage

        ' Connection stays Nothing when the open failed before it was assigned, hence the guard.
        If Not cmd.Connection Is Nothing Then
          RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        End If

        ' Runs in Finally, so the dependent caches are cleared even when the procedure failed.
        CacheExpiry.ExpireProcessRelatedCache()

        If Not dbc Is Nothing Then
          dbc.CloseConn()
        End If
        dbc.Dispose()
      End Try

      Return prc

    Finally
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try

  End Function

  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub

End Class
End Namespace
