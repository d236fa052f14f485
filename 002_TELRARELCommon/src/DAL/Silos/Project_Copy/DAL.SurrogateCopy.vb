' Runs the project copy procedure for a client from one tax year to another and returns a
' ProcResult with timing, error and server message details. Execute builds three integer
' parameters, opens a connection with the stored credentials and executes the procedure without
' reading rows. Proc_InfoMessage appends server messages to the _infoMessage builder, which
' Execute recreates on each call and hands to the result. After every run, whether it succeeded or
' failed, related cache is expired and the connection is closed.
Imports Microsoft.Data.SqlClient

Namespace DAL.Silos.Project_Copy
  
  Public Class API

    Private ReadOnly _appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials
    Public Sub New(appDbCredentials As TELRAREL.Common.DAL.Framework.AppDBCredentials)

      _appDbCredentials = appDbCredentials

    End Sub

    Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of TELRAREL.Common.DAL.Framework.CacheItem)
    Friend Property CacheName As String = "Project_Copy"

    ''' <summary>
    ''' True only when exactly one entry in CacheItemList has this ID.
    ''' </summary>
    Default Public ReadOnly Property CacheExists(ByVal id As Long) As Boolean
      Get
        Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
      End Get
    End Property

    ''' <summary>
    ''' Shared between Execute and Proc_InfoMessage. It is replaced at the start of each Execute
    ''' call.
    ''' </summary>
    Private _infoMessage As System.Text.StringBuilder
    Public Function Execute(Optional ByVal ClientID? As Integer = Nothing,
                               Optional ByVal CopyFromTaxYear? As Integer = Nothing,
                               Optional ByVal CopyToTaxYear? As Integer = Nothing) As TELRAREL.Common.DAL.Framework.ProcResult

      Dim parameters As New List(Of SqlParameter)

      Dim userMessage As String = Nothing

      ' //** Set latest activity date time
      TELRAREL.Common.Helpers.RENNONOR.LastActivityDateTime = DateTime.Now

      Try

        ' Omitted arguments are passed on as Nothing, and CreateParameter decides how they are
        ' sent.
        parameters.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, ClientID))
        parameters.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("CopyFromTaxYear", SqlDbType.Int, ParameterDirection.Input, CopyFromTaxYear))
        parameters.Add(TELRAREL.Common.DAL.Helpers.ParameterHelper.CreateParameter("CopyToTaxYear", SqlDbType.Int, ParameterDirection.Input, CopyToTaxYear))

        Dim procResult As New TELRAREL.Common.DAL.Framework.ProcResult With {
          .ProcName = "usp_ProcessProject_Copy",
          .RootName = "Project_Copy",
          .Parameters = parameters,
          .ProcType = TELRAREL.Common.DAL.Constants.Enums.ProcType.PROCESS
        }

        TELRAREL.Common.Helpers.RENNONOR.ShowDALHourGlass?.Invoke()

        Dim conn As New TELRAREL.Common.DAL.Framework.Connection
        Dim cmd As New SqlCommand

        Dim tickStart As Long = DateTime.Now.Ticks

        _infoMessage = New System.Text.StringBuilder
        Try

          ' A failed open is rethrown so the general catch records ConnectionError through
          ' Finalise.
          If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then 
            Throw New Exception(conn.ConnectionError)
          End If

          cmd.Connection = conn.Conn
          cmd.CommandType = CommandType.StoredProcedure
          cmd.CommandTimeout = TELRAREL.Common.Helpers.RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessProject_Copy)
          cmd.CommandText = procResult.ProcName

          cmd.Parameters.AddRange(parameters.ToArray)
          ' Attached before execution so that PRINT and low-severity messages raised by the
          ' procedure are captured.
          AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage

          cmd.ExecuteNonQuery()

          ' Cache expiry details are saved only outside the web context.
          If Not TELRAREL.Common.Helpers.RENNONOR.IsWeb Then
            'Save any cache expiry details
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_ProcessProject_Copy)
          End If

          procResult.Finalise(userMessage, tickStart)

        Catch sqlEx As SqlException

          procResult.Finalise(userMessage, tickStart, sqlException:=sqlEx)

        Catch ex As Exception

          procResult.Finalise(userMessage, tickStart, netException:=ex)

        Finally
          ' Assigned in Finally so that messages gathered before a failure are still returned.
          procResult.Information = _infoMessage
          ' Connection is still Nothing if opening failed before it was assigned, hence the check.
          ' Removing the handler stops handlers from piling up on the connection.
          If cmd.Connection IsNot Nothing Then
            RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
          End If
          ' Related cache is expired whether or not the procedure succeeded.
          CacheExpiry.ExpireProcessRelatedCache()
          If conn IsNot Nothing Then
            conn.CloseConn()
          End If
          conn.Dispose()
        End Try

        Return procResult

      Finally

        ' Runs even when parameter building throws before the hourglass was shown.
        TELRAREL.Common.Helpers.RENNONOR.HideDALHourGlass?.Invoke()

      End Try

    End Function

    Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
      _infoMessage.AppendLine(e.Message)
    End Sub

  End Class

End Namespace
