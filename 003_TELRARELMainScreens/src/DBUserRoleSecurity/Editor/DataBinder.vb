' RefreshControls clears the fields on the first pass and refills them from SpawnParameters.
' LoadScreenData then reads the record by ID into SCREENDATA.CacheItem, and the controls are
' filled from that cached row. Without an ID, the values come from the spawn DataRow instead. The
' permission type list is fetched again on every reload. Main_Save sends the fields to the data
' layer and stores the returned ID, which BusinessLogic uses to tell a new record from an edited
' one.
Option Explicit On

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Namespace DBUserRoleSecurity.Editor
  ''' <summary>
  ''' Moves one role permission record between the data layer and the screen fields and sends saves.
  ''' </summary>
  Public Class DataBinder
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' BusinessLogic sets this when the permission type changes; Configuration.Refresh reloads
    ''' while it is True, and the save button is enabled only while it is True and Main_IsValid
    ''' passes.
    ''' </summary>
    Property IsDirty As Boolean = False

    Public Sub New(configuration As Configuration)
      _cfg = configuration
      IsDirty = False
    End Sub

    Private Sub LoadScreenData()
      With _cfg.Fields
        If .DBUserRoleSecurityID.HasValue Then
          ' An existing record is read through the data layer; a failed read throws with False,
          ' and a successful read without exactly one row throws with True.
          Dim cacheItem As CacheItem = RENNONOR.DataLayer.DBUserRoleSecurity.Get(DBUserRoleSecurityID:= .DBUserRoleSecurityID)
          ' Both a failed read and a read that does not return exactly one row throw.
          If Not cacheItem.Success Then Throw New ScreenDataException(cacheItem, False)
          If Not cacheItem.IsSingleRow Then Throw New ScreenDataException(cacheItem, True)
          SCREENDATA.CacheItem = cacheItem
        Else
          ' A new record has no cache item, so every later read of CacheItem below is guarded by
          ' the ID check.
          SCREENDATA.CacheItem = Nothing
        End If
      End With
    End Sub

    Public Sub RefreshControls()
      With _cfg.Fields
        'suppress events during update
        WFSV.IsSuppressEvents = True

        ' Runs on the first pass and after a save clears IsInitialised; later refreshes keep the
        ' current ID and reload by it.
        If Not _cfg.IsInitialised Then
          .DBUserRoleSecurityID = Nothing
          .UserRoleID = Nothing
          .SecurityGroupID = Nothing
          .UserRoleNameTextBox.Value = Nothing
          .SecurityGroupNameTextBox.Value = Nothing
          .PermissionTypeIDComboBox.SelectedValue = Nothing
          .DBUserRoleSecurityID = _cfg.SpawnParameters.DBUserRoleSecurityID
          ' Example: spawned with no ID but with a DataRow, the role and group IDs and names come
          ' from the row and the combo box stays empty, so save stays hidden until a permission
          ' type is picked.
          If .DBUserRoleSecurityID Is Nothing AndAlso _cfg.SpawnParameters.DataRow IsNot Nothing Then
            .UserRoleID = _cfg.SpawnParameters.DataRow.Field(Of Integer?)(Common.DAL.Silos.DBUserRoleSecurity.Fields.USERROLEID)
            .SecurityGroupID = _cfg.SpawnParameters.DataRow.Field(Of Integer?)(Common.DAL.Silos.DBUserRoleSecurity.Fields.SECURITYGROUPID)
            .UserRoleNameTextBox.Value = _cfg.SpawnParameters.DataRow.Field(Of String)(Common.DAL.Silos.DBUserRoleSecurity.Fields.USERROLENAME)
            .SecurityGroupNameTextBox.Value = _cfg.SpawnParameters.DataRow.Field(Of String)(Common.DAL.Silos.DBUserRoleSecurity.Fields.SECURITYGROUPNAME)
          End If
        End If

        'load screen data
        LoadScreenData()
        ' Events are re-enabled before the early return so the screen is not left suppressing
        ' them.
        If _cfg.IsAbortAndClose Then
          WFSV.IsSuppressEvents = False
          Return
        End If

        'populate controls
        If .DBUserRoleSecurityID IsNot Nothing Then .UserRoleID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DBUserRoleSecurity.Fields.USERROLEID)
        If .DBUserRoleSecurityID IsNot Nothing Then .SecurityGroupID = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DBUserRoleSecurity.Fields.SECURITYGROUPID)
        If .DBUserRoleSecurityID IsNot Nothing Then .UserRoleNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DBUserRoleSecurity.Fields.USERROLENAME)
        If .DBUserRoleSecurityID IsNot Nothing Then .SecurityGroupNameTextBox.Value = SCREENDATA.CacheItem.GetSingleValue(Of String)(Common.DAL.Silos.DBUserRoleSecurity.Fields.SECURITYGROUPNAME)
        ' Fetched on every reload whether or not there is an ID; a failed read throws, and
        ' Configuration.Refresh turns that into an abort.
        SCREENDATA.PermissionTypeIDComboBox_CACHEITEM = RENNONOR.DataLayer.PermissionType.Get()
        If Not SCREENDATA.PermissionTypeIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(SCREENDATA.PermissionTypeIDComboBox_CACHEITEM, False)
        .PermissionTypeIDComboBox.Initialize(SCREENDATA.PermissionTypeIDComboBox_CACHEITEM.Data, Common.DAL.Silos.DBUserRoleSecurity.Fields.PERMISSIONTYPEID, Common.DAL.Silos.DBUserRoleSecurity.Fields.PERMISSIONTYPENAME)
        ' Set only after Initialize has filled the list.
        If .DBUserRoleSecurityID IsNot Nothing Then .PermissionTypeIDComboBox.SelectedValue = SCREENDATA.CacheItem.GetSingleValue(Of Integer?)(Common.DAL.Silos.DBUserRoleSecurity.Fields.PERMISSIONTYPEID)

        'screen refresh complete
        WFSV.IsSuppressEvents = False
        ' Cleared last, so any change event raised while filling the controls does not leave the
        ' screen dirty.
        IsDirty = False
      End With
    End Sub

    ''' <summary>
    ''' Called by ShowScreen after the first Refresh; it has no body.
    ''' </summary>
    Public Sub SetControlInitialValues()
    End Sub

    Public Function GetScreenSubTitle() As String
      ' Example: role name "Editors" and group "Reports" give "Editors - Reports"; a record
      ' without an ID gets no subtitle.
      Return If(_cfg.Fields.DBUserRoleSecurityID.HasValue, _cfg.Fields.UserRoleNameTextBox.Value & " - " & _cfg.Fields.SecurityGroupNameTextBox.Value, Nothing)
    End Function

    Public Function Main_PreSave() As Boolean
      With _cfg.Fields
        Dim errMessages As New List(Of String)

        ' Messages are joined with CR LF into one dialog, and the save goes ahead only when the
        ' list is empty.
        If errMessages.Count > 0 Then MessageBoxHelper.ShowOK(String.Join(Chr(13) & Chr(10), errMessages))

        'save fail if error messages exist
        Return errMessages.Count = 0
      End With
    End Function

    Public Function Main_Save() As Boolean
      With _cfg.Fields
        ' A Nothing ID goes to the data layer for a new record.
        Dim result As ProcResult =
          RENNONOR.DataLayer.DBUserRoleSecurity.Save(.DBUserRoleSecurityID, .UserRoleID, .SecurityGroupID, .PermissionTypeIDComboBox.SelectedValue)

        If result.Success Then
          ' Storing the returned ID puts the screen into edit state and is what BusinessLogic
          ' copies into SpawnParameters for the reload.
          .DBUserRoleSecurityID = result.ReturnValue
          IsDirty = False
        Else
          ' Only non-validation failures are logged, but every failure shows its user message.
          If result.IsNotValidation Then MainForm.LogScreenProcResultError(result)
          MessageBoxHelper.ShowOK(result.UserErrorMessage())
        End If
        ' Copied from the result whether the save succeeded or failed.
        _cfg.HasRowVersionValidation = result.HasRowVersionValidation

        Return result.Success
      End With
    End Function

  End Class
End Namespace
