Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports Microsoft.Data.SqlClient
Imports System.Text

Namespace DAL.Silos.TaxPFIC_CalcTotals

''' <summary>
''' Runs usp_ProcessTaxPFIC_CalcTotals after table and row security checks. Refusals and database
''' errors come back in the ProcResult and are not thrown.
''' </summary>
Public Class API

  '########################################################################################################################
  '###   MEMBER VARIABLES
  '########################################################################################################################

  Private ReadOnly _appDbCredentials As AppDBCredentials
  Private _infoMessage As StringBuilder
  ''' <summary>
  ''' BlockingCollection allows the cache list to be read and added to from several threads.
  ''' </summary>
  Friend Property CacheItemList As New System.Collections.Concurrent.BlockingCollection(Of CacheItem)
  Friend Property CacheName As String = "TaxPFIC_CalcTotals"

  '########################################################################################################################
  '###   CACHE CHECKER
  '########################################################################################################################

  ''' <summary>
  ''' Checks whether a cache exists for the given id
  ''' </summary>
  Public ReadOnly Property CacheExists(id As Long) As Boolean
    Get
      ' True only when exactly one item has this id. A duplicate id yields False.
      Dim cacheitems As IEnumerable(Of CacheItem) = From item As CacheItem In CacheItemList Where item.CacheItemID = id
      If cacheitems IsNot Nothing AndAlso cacheitems.Count = 1 Then Return True
      Return False
    End Get
  End Property

  '########################################################################################################################
  '###   CONSTRUCTOR
  '########################################################################################################################

  Public Sub New(appDbCredentials As AppDBCredentials)

    'Param init
    _appDbCredentials = appDbCredentials

  End Sub

  '########################################################################################################################
  '###   EXECUTE PROCESS
  '########################################################################################################################

  Public Function Execute(Optional TaxPFICID As Integer? = Nothing, Optional WebUID As Integer? = Nothing, Optional ClientID As Integer? = Nothing) As ProcResult

    'Setup for process
    Dim params As New List(Of SqlParameter)
    Dim responsibleUserName As String = Nothing
    ' Set before any checks, so refused calls also count as activity.
    RENNONOR.LastActivityDateTime = DateTime.Now

    ' The hourglass is hidden on every return, including the security early returns that never
    ' showed it.
    Try

      'Create parameters
      params.Add(ParameterHelper.CreateParameter("TaxPFICID", SqlDbType.Int, ParameterDirection.Input, TaxPFICID))
      ' ClientID is not sent to the procedure. It is used only for the row security check.
      params.Add(ParameterHelper.CreateParameter("WebUID", SqlDbType.Int, ParameterDirection.Input, WebUID))

      'Create the result object
      Dim processResult As New ProcResult
      processResult.ProcName = "usp_ProcessTaxPFIC_CalcTotals"
      processResult.RootName = "TaxPFIC_CalcTotals"
      processResult.Parameters = params
      processResult.ProcType = Constants.Enums.ProcType.PROCESS

      ' With row security on, a call without WebUID stops here without touching the database.
      If RENNONOR.IsRowSecurity AndAlso Not WebUID.HasValue Then
        processResult.Finalise(Nothing, Nothing, Nothing, Nothing, Nothing, True)
        Return processResult
      End If

      'Table Security - current user has to have full access to update this data
      If WebUID.HasValue Then
        Dim result As Framework.CacheItem = RENNONOR.DataLayer.DBUser_DALSecurity.Get(WebUID)
        If Not result.Success Then
          processResult.Finalise(responsibleUserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
          Return processResult
        End If
        ' Only the first row of the user lookup is used, for both the user name and the role.
        responsibleUserName = result.Data.Rows(0).Field(Of String)(DBUser_DALSecurity.Fields.COMPOSITEUSERNAME)
        ' The role must have full access for 561. A successful but empty result means no
        ' permission.
        result = RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.Get(561, result.Data.Rows(0).Field(Of Integer)(DBUser_DALSecurity.Fields.USERROLEID))
        If Not result.Success Then
          processResult.Finalise(responsibleUserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
          Return processResult
        End If
        If GeneralHelpers.IsEmpty(result.Data) Then
          processResult.Finalise(responsibleUserName, Nothing, "The current user does not have role security permission to edit this data", Nothing, Nothing, False)
          Return processResult
        End If
      End If

      'Row Security: check the user has permission to update the client
      If WebUID.HasValue Then
        ' ClientID is passed as given, including Nothing.
        Dim result As Framework.CacheItem = RENNONOR.DataLayer.RowSecurity.Get(ClientID, WebUID, True, False)
        If Not result.Success Then
          processResult.Finalise(responsibleUserName, Nothing, result.ExtendedErrorMessage, Nothing, Nothing, False)
          Return processResult
        End If
        If GeneralHelpers.IsEmpty(result.Data) Then
          processResult.Finalise(responsibleUserName, Nothing, "The current user does not have row security permission to edit this data", Nothing, Nothing, False)
          Return processResult
        End If
      End If

      'Setup connection provided no error
      RENNONOR.ShowDALHourGlass?.Invoke()
      Dim conn As New Connection
      Dim command As New SqlCommand

      'Start tick used to measure time spent on proc execution
      Dim startTick As Long = DateTime.Now.Ticks

      _infoMessage = New StringBuilder
      ' A SqlException and any other exception go into different Finalise arguments. The Finally
      ' still removes the handler, expires process caches and closes the connection on failure.
      Try

        'Open connection
        If Not conn.OpenConn(_appDbCredentials.Server, _appDbCredentials.Database, _appDbCredentials.UserName, _appDbCredentials.Password) Then Throw New Exception(conn.ConnectionError)

        'Setup command object
        command.Connection = conn.Conn
        command.CommandType = CommandType.StoredProcedure
        ' 19067 is used here and in DBWebCacheExpiry.Save, so keep both in step.
        command.CommandTimeout = RENNONOR.DataLayer.GetQueryTimeout(Constants.Enums.DBProcData.usp_ProcessTaxPFIC_CalcTotals)
        command.CommandText = processResult.ProcName
        command.Parameters.AddRange(params.ToArray)

        'Connection events
        ' Collects server info messages into _infoMessage. That buffer is an instance field
        ' replaced on each call, so overlapping Execute calls on one API share it.
        AddHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage

        'Process
        command.ExecuteNonQuery()

        'Set the max web change date/time
        If Not RENNONOR.IsWeb Then
          ' Only non-web callers record the web cache change time.
          RENNONOR.DataLayer.DBWebCacheExpiry.Save(Constants.Enums.DBProcData.usp_ProcessTaxPFIC_CalcTotals)
        End If

        'Output message and responsible user
        processResult.Finalise(responsibleUserName, startTick, Nothing, Nothing, Nothing, False)

      Catch ex As SqlException
        processResult.Finalise(responsibleUserName, startTick, Nothing, Nothing, ex, False)
      Catch ex As Exception
        processResult.Finalise(responsibleUserName, startTick, Nothing, ex, Nothing, False)
      Finally

        'Return info messages from process
        processResult.Information = _infoMessage

        'Remove event handler
        If Not command.Connection Is Nothing Then RemoveHandler command.Connection.InfoMessage, AddressOf Proc_InfoMessage

        'Expire caches that have a process value flagged
        CacheExpiry.ExpireProcessRelatedCache()

        'Close connection
        If Not conn Is Nothing Then conn.CloseConn()
        conn.Dispose()

      End Try

      'Return result
      Return processResult

    Finally

      'Hide the hourglass
      RENNONOR.HideDALHourGlass?.Invoke()

    End Try

  End Function

  '########################################################################################################################
  '###   PROC INFORMATION
  '########################################################################################################################

  Private Sub Proc_InfoMessage(sender As Object, e As SqlInfoMessageEventArgs)

    'Add message from proc to information messages
    _infoMessage.AppendLine(e.Message)

  End Sub

End Class
End Namespace
