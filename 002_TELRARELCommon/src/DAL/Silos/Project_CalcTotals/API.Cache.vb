' Runs the usp_ProcessProject_CalcTotals stored procedure as a process step and reports the
' outcome as a ProcResult. Execute builds the parameters and opens a connection with the stored
' credentials. It hooks the connection's InfoMessage event so Proc_InfoMessage gathers server
' messages into _infoMessage, and those messages are attached to the result whether or not the
' call fails. After each attempt it expires process-related cache and closes the connection, and
' the DAL hourglass stays shown for the whole call.
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Constants
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Project_CalcTotals
Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  Private _infoMessage As Text.StringBuilder

  Friend Property CacheItemList As New Concurrent.BlockingCollection(Of Framework.CacheItem)
  Friend Property [CacheName] As String = "Project_CalcTotals"

  Public ReadOnly Property [CacheExists](id As Int64) As Boolean
    Get
      ' True only when exactly one item has the ID; no match or duplicates give False.
      Return (CacheItemList.Where(Function(item) item.CacheItemID = id)).Count = 1
    End Get
  End Property

  Public Sub New(ByVal appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

  Public Function Execute(Optional [ProjectID] As Integer? = Nothing, Optional [ClientID] As Integer? = Nothing, Optional [InclCompletedProjects] As Boolean = False, Optional [IsOvernight] As Boolean = False, Optional OverrideQueryTimeout As Integer? = Nothing) As ProcResult
    Dim pl As List(Of SqlParameter) = New List(Of SqlParameter)
    Dim app As String = Nothing
    RENNONOR.LastActivityDateTime = Date.Now
    Try
      pl.Add(ParameterHelper.CreateParameter("ProjectID", SqlDbType.Int, ParameterDirection.Input, [ProjectID]))
      pl.Add(ParameterHelper.CreateParameter("ClientID", SqlDbType.Int, ParameterDirection.Input, [ClientID]))
      pl.Add(ParameterHelper.CreateParameter("InclCompletedProjects", SqlDbType.Bit, ParameterDirection.Input, [InclCompletedProjects]))
      pl.Add(ParameterHelper.CreateParameter("IsOvernight", SqlDbType.Bit, ParameterDirection.Input, [IsOvernight]))
      Dim st As New ProcResult With {
        .ProcName = "usp_ProcessProject_CalcTotals",
        .RootName = "Project_CalcTotals",
        .Parameters = pl,
        .ProcType = Enums.ProcType.PROCESS
      }
      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim cConn As New Connection()
      Dim cmd As New SqlCommand()
      Dim ticks As Long = Date.Now.Ticks
      ' Reset on each call so messages from an earlier run don't carry into this result.
      _infoMessage = New Text.StringBuilder
      Try
        If Not cConn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(cConn.ConnectionError)
        End If
        cmd.Connection = cConn.Conn
        cmd.CommandType = Data.CommandType.StoredProcedure
        ' An explicit timeout wins; otherwise the configured timeout for this procedure is used.
        cmd.CommandTimeout = If(OverrideQueryTimeout, RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessProject_CalcTotals))
        cmd.CommandText = st.ProcName
        cmd.Parameters.AddRange(pl.ToArray)
        AddHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        cmd.ExecuteNonQuery()
        ' Outside the web host, the expiry record for this procedure is saved, but only after the
        ' procedure has run without throwing.
        If Not RENNONOR.IsWeb Then
          RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_ProcessProject_CalcTotals)
        End If
        st.Finalise(app, ticks, Nothing, Nothing, Nothing, False)
      Catch ex As SqlException
        ' SQL errors go in Finalise's fifth argument and other errors in its fourth, so the result
        ' records which kind of failure occurred.
        st.Finalise(app, ticks, Nothing, Nothing, ex, False)
      Catch ex As Exception
        st.Finalise(app, ticks, Nothing, ex, Nothing, False)
      Finally
        st.Information = _infoMessage
        If cmd.Connection IsNot Nothing Then
          ' Detaches the handler so it does not stay bound to the connection after this call.
          RemoveHandler cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        End If
        ' Runs on success and failure alike, so process-related cache is expired even when the
        ' procedure errors.
        CacheExpiry.ExpireProcessRelatedCache()
        If cConn IsNot Nothing Then
          cConn.CloseConn()
        End If
        cConn.Dispose()
      End Try
      Return st
    Finally
      ' Hides the hourglass even if building the parameters or the inner cleanup throws.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

  Private Sub Proc_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs)
    _infoMessage.AppendLine(e.Message)
  End Sub
End Class
End Namespace
