#Region " Namespaces "
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports System.Text
Imports Microsoft.Data.SqlClient
Imports System.Collections.Concurrent
Imports TELRAREL.Common.DAL.Constants
#End Region

Namespace DAL.Silos.TaxReturn_Confirm

''' <summary>
''' Confirms, or with Undo reverses, a tax return by running the usp_ProcessTaxReturn_Confirm stored
''' procedure, after checking user, role and row security when a WebUID is given. Execute builds the
''' parameters, runs the security lookups in order and returns early on the first failure, then
''' calls the procedure. While the procedure runs, Proc_InfoMessage gathers server messages into the
''' _infoMessage field, which Execute resets on each call. Errors raised by the procedure call are
''' reported through the returned ProcResult rather than thrown. The call then expires related cache
''' and, on success, may write a change log entry.
''' </summary>
Public Class API
  Private ReadOnly _appDbCredentials As AppDBCredentials
  Private _infoMessage As StringBuilder
  Friend Property CacheItemList As New BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxReturn_Confirm"

#Region " Cache Methods "
  ''' <summary>
  ''' Returns True only when exactly one cached item has this id, so both no match and duplicate ids
  ''' give False; as the Default property it is read as api(id).
  ''' </summary>
  Default Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      Return CacheItemList.Where(Function(item) item.CacheItemID = id).Count = 1
    End Get
  End Property
#End Region

#Region " Constructors "
  Public Sub New(appDbCredentials As AppDBCredentials)
    _appDbCredentials = appDbCredentials
  End Sub
#End Region

#Region " Execute "
  ''' <summary>
  ''' ClientID is used only for the row security check and is not sent to the procedure.
  ''' </summary>
  Public Function [Execute](Optional TaxReturnID As Integer? = Nothing, Optional Undo As Boolean = False, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult
    Dim ProcParams As New List(Of SqlParameter)
    Dim compositeUserName As String = Nothing
    ' Starts from the global setting; when WebUID is given, the user's own HASCHANGELOG flag
    ' replaces it.
    Dim hasChangeLog As Boolean = RENNONOR.HasChangeLog
    RENNONOR.LastActivityDateTime = DateTime.Now

    Try
      ProcParams.Add(ParameterHelper.CreateParameter("TaxReturnID", SqlDbType.Int, ParameterDirection.Input, TaxReturnID))
      ProcParams.Add(ParameterHelper.CreateParameter("Undo", SqlDbType.Bit, ParameterDirection.Input, Undo))
      ProcParams.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))


      Dim procResult As New ProcResult With {.ProcName = "usp_ProcessTaxReturn_Confirm", .RootName = "TaxReturn_Confirm", .Parameters = ProcParams, .ProcType = Enums.ProcType.PROCESS}

      ' Under row security an anonymous call is finalised and returned without touching the
      ' database.
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
        procResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return procResult
      End If

      If WebUID.HasValue Then
        ' Row 0 of this user lookup supplies the user name, the change log flag and the role id
        ' used in the role check below.
        Dim result As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not result.Success Then
          procResult.Finalise(compositeUserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
          Return procResult
        End If
        compositeUserName = result.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        hasChangeLog = result.Data.Rows(0).Field(Of Boolean)(DBUser_DALSecurity.Fields.HASCHANGELOG)

        'Role Security lookup: User must have [Confirm Tax Return] access to this method
        result = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, result.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
        If Not result.Success Then
          procResult.Finalise(compositeUserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
          Return procResult
        End If
        ' An empty result means the role lacks full access, even though the lookup itself
        ' succeeded.
        If GeneralHelpers.IsEmpty(result.Data) Then
          procResult.Finalise(compositeUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
          Return procResult
        End If

        'Row security lookup: User must have access to the given ClientID.
        result = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
        If Not result.Success Then
          procResult.Finalise(compositeUserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
          Return procResult
        End If
        If GeneralHelpers.IsEmpty(result.Data) Then
          procResult.Finalise(compositeUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
          Return procResult
        End If
      End If

      RENNONOR.ShowDALHourGlass?.Invoke()

      Dim changeLogHelper As New ChangeLogHelper(False, False, True)
      ' The tax return is read before the procedure runs; its full name is later written to the
      ' change log.
      Dim taxReturnResult As CacheItem = RENNONOR.DataLayer.TaxReturn().Get(TaxReturnID)
      Dim changeLogUserID As Integer? = Nothing
      Dim changeLogUsername As String = Nothing

      changeLogHelper.Compare("TaxReturnID", TaxReturnID, Nothing, Nothing, Nothing, False)
      ' Undo is compared against False, so the change text reflects whether this call is an undo.
      changeLogHelper.Compare("Undo", Undo, False, Nothing, Nothing, False)

      Dim conn As New Connection
      Dim Cmd As New SqlCommand

      ' The tick count at start is handed to Finalise with every outcome of the procedure call.
      Dim processLog As Long = DateTime.Now.Ticks

      _infoMessage = New StringBuilder
      Try

        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then
          Throw New Exception(conn.ConnectionError)
        End If

        Cmd.Connection = conn.Conn
        Cmd.CommandType = CommandType.StoredProcedure
        Cmd.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Enums.DBProcData.usp_ProcessTaxReturn_Confirm)
        Cmd.CommandText = procResult.ProcName
        Cmd.Parameters.AddRange(ProcParams.ToArray())

        ' The handler must be attached before ExecuteNonQuery so that server messages raised
        ' during the run are captured.
        AddHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        Cmd.ExecuteNonQuery()

        ' Only non-web callers record a cache expiry for this procedure.
        If Not RENNONOR.IsWeb Then
          RENNONOR.DataLayer.DBWebCacheExpiry.Save(Enums.DBProcData.usp_ProcessTaxReturn_Confirm)
        End If

        procResult.Finalise(compositeUserName, processLog, Nothing, Nothing, Nothing, False)

      Catch sqlEx As SqlException
        procResult.Finalise(compositeUserName, processLog, Nothing, Nothing, sqlEx, False)
      Catch ex As Exception
        procResult.Finalise(compositeUserName, processLog, Nothing, ex, Nothing, False)
      Finally
        procResult.Information = _infoMessage
        If Cmd.Connection IsNot Nothing Then
          RemoveHandler Cmd.Connection.InfoMessage, AddressOf Proc_InfoMessage
        End If

        ' Runs whether or not the procedure succeeded.
        CacheExpiry.ExpireProcessRelatedCache()

        If hasChangeLog AndAlso procResult.Success Then
          ' SafeRows(0)? yields Nothing when the tax return lookup found no row, so the entry is
          ' saved without a name.
          RENNONOR.DataLayer.ChangeLog().Save(Nothing, 4, changeLogHelper.ChangeText, TaxReturnID, taxReturnResult.Data.SafeRows(0)?.Field(Of String)(Silos.TaxReturn.Fields.TAXRETURNFULLNAME), changeLogUserID, changeLogUsername, Enums.DBChangeLogKey.TaxReturn_Confirm, WebUID, Nothing, Nothing)
        End If

        If conn IsNot Nothing Then
          conn.CloseConn()
        End If
        conn.Dispose()

      End Try

      Return procResult
    Finally

      ' Runs on every exit, including the early security returns made before the hourglass was
      ' shown.
      RENNONOR.HideDALHourGlass?.Invoke()

    End Try
  End Function

  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)
    ' Each message goes on its own line in the text that ends up in procResult.Information.
    _infoMessage.AppendLine(e.Message)
  End Sub
#End Region

End Class

End Namespace
