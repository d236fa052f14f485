' Runs the usp_ProcessTimesheetKPI_Refresh stored procedure with no parameters and reports the
' outcome as a ProcResult rather than rethrowing. Messages the server sends during the run are
' collected into that result. Afterwards CacheExpiry empties the TimesheetKPI_List and
' TimesheetKPI_SummaryList caches, whether the procedure succeeded or not.
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers.TELRARELLogger.VB
Imports Microsoft.Data

Namespace DAL.Silos.TimesheetKPI_Refresh

  Public Class API

    Private ReadOnly _appDbCredentials As AppDBCredentials
    Private _infoMessage As Text.StringBuilder

    Friend Property CacheItemList As New BlockingCollection(Of Framework.CacheItem)

    Friend Property CacheName As String = "TimesheetKPI_Refresh"

    ''' <summary>
    ''' True only when exactly one cached item has this ID; no match and duplicate matches both give
    ''' False.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    Sub New(appDbCredentials As AppDBCredentials)
      _appDbCredentials = appDbCredentials
    End Sub

    Public Function Execute(Optional OverrideQueryTimeout As [Int32]? = Nothing) As ProcResult
      Dim parms As New List(Of SqlClient.SqlParameter)
      Dim SQLAudit As String = Nothing

      Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try
        Dim ProcResult As New ProcResult With {
        .ProcName = "usp_ProcessTimesheetKPI_Refresh",
        .RootName = "TimesheetKPI_Refresh",
        .Parameters = parms,
        .ProcType = ProcType.PROCESS}

        Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New Framework.Connection
        Dim sq As New SqlClient.SqlCommand

        ' The start ticks are passed to Finalise on every path so that the call can be timed.
        Dim tStart As Long = DateTime.Now.Ticks
        ' A fresh builder is made for each call, so Information holds only the messages from this
        ' run.
        _infoMessage = New Text.StringBuilder
        Try

          ' A failed open is turned into an exception so that the general Catch below records it.
          If conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) = False Then Throw New Exception(message:=conn.ConnectionError)

          sq.Connection = conn.Conn
          sq.CommandType = CommandType.StoredProcedure
          ' An explicit timeout takes precedence; otherwise the timeout configured for this
          ' procedure is used.
          sq.CommandTimeout = If(OverrideQueryTimeout, Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessTimesheetKPI_Refresh))
          sq.CommandText = ProcResult.ProcName
          sq.Parameters.AddRange(parms.ToArray)

          ' The handler is attached before executing so every server message raised during the
          ' call lands in _infoMessage; Finally detaches it again.
          AddHandler sq.Connection.InfoMessage, AddressOf Proc_InfoMessage

          sq.ExecuteNonQuery()

          ProcResult.Finalise(SQLAudit, tStart, Nothing, Nothing, Nothing, False)

        Catch ex As SqlClient.SqlException
          ProcResult.Finalise(SQLAudit, tStart, Nothing, Nothing, ex, False)
        Catch ex As Exception
          ProcResult.Finalise(SQLAudit, tStart, Nothing, ex, Nothing, False)
        Finally
          ProcResult.Information = _infoMessage
          If sq.Connection IsNot Nothing Then RemoveHandler sq.Connection.InfoMessage, AddressOf Proc_InfoMessage
          ' This runs even when the procedure failed, so the related caches are emptied after
          ' every attempt.
          CacheExpiry.ExpireProcessRelatedCache()
          If conn IsNot Nothing Then conn.CloseConn()
          conn.Dispose()
        End Try

        Return ProcResult
      Finally
        ' The outer Try makes sure the hourglass shown earlier is hidden on every exit path.
        Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()
      End Try
    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlClient.SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

  Public Class CacheExpiry
    ''' <summary>
    ''' Defines the process that when executed, will expire the cache for ANY Calls on this class.
    ''' </summary>
    ''' <remarks>This is where we define which caches this proc updates</remarks>
    Public Shared Sub ExpireProcessRelatedCache()
      ' Clearing both lists removes every cached item in the list and summary silos.
      Common.Helpers.RENNONOR.DataLayer.TimesheetKPI_List.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TimesheetKPI_SummaryList.CacheItemList.Clear()
    End Sub
  End Class

End Namespace
