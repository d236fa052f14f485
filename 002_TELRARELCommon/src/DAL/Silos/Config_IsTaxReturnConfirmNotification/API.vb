' Runs the stored procedure usp_ProcessConfig_IsTaxReturnConfirmNotification with a single bit
' parameter and reports the outcome as a ProcResult. Execute opens its own connection and hooks
' Proc_InfoMessage so that server messages collect in _infoMessage. Any SqlException or other
' exception goes to ProcResult.Finalise instead of being rethrown. Whatever the outcome, it
' attaches the collected messages, detaches the handler, expires process-related cache and closes
' the connection before returning.
#Region " Imports "

Imports System.Text
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports TELRAREL.Common.DAL.Helpers
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Constants.Enums

#End Region

Namespace DAL.Silos.Config_IsTaxReturnConfirmNotification
Public Class API

#Region " Private Variables "

  Private ReadOnly _appDbCredentials As AppDBCredentials
  ''' <summary>
  ''' Replaced at the start of every Execute call and appended to by Proc_InfoMessage, so it holds
  ''' only the messages from the latest call on this instance.
  ''' </summary>
  Private _infoMessage As StringBuilder

#End Region

#Region " Cache "

  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "Config_IsTaxReturnConfirmNotification"
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one item has the id, so no match gives False, and two items both
      ' with id 5 also give False.
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property

#End Region

#Region " Properties "


#End Region

#Region " Constructors "

  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub

#End Region

#Region " Public Interface "

  ''' <summary>
  ''' A Boolean can't be Nothing, so omitting the argument sends False (0) to the procedure.
  ''' </summary>
  Public Function Execute(Optional ByVal IsTaxReturnConfirmNotification As Boolean = Nothing) As ProcResult
    Dim sqlParameterList As New List(Of SqlParameter)
    Dim errorMessage As String = Nothing
    RENNONOR.LastActivityDateTime = Date.Now
    Try
      Call sqlParameterList.Add(ParameterHelper.CreateParameter("IsTaxReturnConfirmNotification", SqlDbType.Bit, ParameterDirection.Input, IsTaxReturnConfirmNotification))
      ' #################################################################################################################
      Dim procResult As New ProcResult With {.ProcName = "usp_ProcessConfig_IsTaxReturnConfirmNotification", .RootName = "Config_IsTaxReturnConfirmNotification", .Parameters = sqlParameterList, .ProcType = ProcType.PROCESS}
      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim conn As New Framework.Connection ' each connection is sepreately handled, hence, new connection for each api call. If you are joining the connection, call it once only
      Dim sqlCommand As New SqlCommand
      _infoMessage = New StringBuilder
      ' Start time in ticks, passed to Finalise on the success path and on both exception paths.
      Dim stamp As Long = Date.Now.Ticks
      Try
        ' A failed open throws here, so the general Catch below passes an exception carrying
        ' ConnectionError to Finalise.
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(conn.ConnectionError)
        End If
        sqlCommand.Connection = conn.Conn
        sqlCommand.CommandType = CommandType.StoredProcedure
        sqlCommand.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessConfig_IsTaxReturnConfirmNotification)
        sqlCommand.CommandText = procResult.ProcName
        sqlCommand.Parameters.AddRange(sqlParameterList.ToArray)
        ' Attached before ExecuteNonQuery so that messages raised while the procedure runs are
        ' captured, and detached again in the Finally block.
        AddHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
        sqlCommand.ExecuteNonQuery()
        ' The cache expiry for this procedure is saved only outside web mode.
        If Not RENNONOR.IsWeb Then
          RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_ProcessConfig_IsTaxReturnConfirmNotification)
        End If
        procResult.Finalise(errorMessage, stamp)
      Catch sqlEXP As SqlException
        procResult.Finalise(errorMessage, stamp, , , sqlEXP)
      Catch genEXP As Exception
        procResult.Finalise(errorMessage, stamp, , genEXP)
      Finally
        procResult.Information = _infoMessage
        If sqlCommand.Connection IsNot Nothing Then
          RemoveHandler sqlCommand.Connection.InfoMessage, AddressOf Proc_InfoMessage
        End If
        ' Runs on success and on failure alike, because it sits in the Finally block.
        CacheExpiry.ExpireProcessRelatedCache()
        If conn IsNot Nothing Then
          Call conn.CloseConn() ' when you call this, the underlining connection from the connection Pool which is conn.Conn is released 
        End If
        conn.Dispose()
      End Try
      Return procResult
      ' #################################################################################################################
    Finally
      ' The outer Finally hides the hourglass even when parameter creation fails and the exception
      ' escapes, since this Try has no Catch.
      RENNONOR.HideDALHourGlass?.Invoke()
    End Try
  End Function

#End Region

#Region " Private Methods "

  Private Sub Proc_InfoMessage(ByVal sender As [Object], ByVal e As SqlInfoMessageEventArgs)
    Call _infoMessage.AppendLine(e.Message)
  End Sub

#End Region

#Region "Find Cache & List"


#End Region

End Class

End Namespace
