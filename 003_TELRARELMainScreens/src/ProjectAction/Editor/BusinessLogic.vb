' Drives the behaviour of an editor screen that records a workflow action against a project,
' working through the Configuration passed in, which holds the fields, data binder, dialog form
' and custom methods. Changes cascade in a fixed chain: a project change loads its workflow status
' and type, those rebuild the list of workflow actions, and an action choice sets the team role,
' the completion flag and the required assignee. Each change marks the binder dirty and recomputes
' whether Save may be used. Saving runs the pre-save checks, saves, recalculates project totals,
' then closes or reloads the screen. Most handlers catch any exception, flag the screen to abort,
' and report a critical error.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace ProjectAction.Editor
''' <summary>
''' Holds no data of its own apart from the last computed State and dirty flag; every field it reads
''' or writes belongs to the Configuration given to the constructor.
''' </summary>
Public Class BusinessLogic
#Region "Properties"
  Private ReadOnly _cfg As Configuration
  
  ''' <summary>
  ''' Set only by RefreshState, so it stays Nothing until RefreshState has run once.
  ''' </summary>
  Private _currentState As State
  Friend ReadOnly Property CurrentState As State
    Get
      Return _currentState
    End Get
  End Property
#End Region

#Region "Constructor"
  Public Sub New(config As Configuration)
    _cfg = config
  End Sub
#End Region

#Region "Key Down"
  ''' <summary>
  ''' Handles the screen's keyboard shortcuts; keys that match none of the branches are ignored.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
  
    Try
      With _cfg
        ' F7 and F8 both move focus on from the active control and differ only in the Boolean
        ' passed to SelectNextControl.
        If e.KeyCode = Keys.F7 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
        ElseIf e.KeyCode = Keys.F8 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
        ElseIf e.KeyCode = Keys.F12 Then
          _cfg.Fields.MainSaveButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.S Then
          If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Change Then
            _cfg.Fields.MainSaveButton.Select()
            _cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
        ElseIf e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()
        ElseIf e.Alt And e.KeyCode = Keys.C Then
          If _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Change Then
            _cfg.Fields.MainCancelButton.Select()
            _cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      ' The flag is tested in Finally, so the critical error is raised whenever the screen is
      ' marked for abort, whichever catch set it.
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
    
  End Sub
#End Region
  
#Region "Form Specific"
  ''' <summary>
  ''' Opens the user selector limited to the current team role and project and to active users, then
  ''' copies the picked user back into the assignee fields.
  ''' </summary>
  Public Sub AssignToUIDSelectorButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      Dim result = MainForm.OpenDialog(GetType(Screens.DBUser.Selector.Configuration), _
                                       New Screens.DBUser.Selector.SpawnParameters With _
                                       { _
                                         .Main_TeamRoleID = _cfg.Fields.AssignToTeamRoleID, _
                                         .Main_ProjectID = _cfg.Fields.ProjectID, _
                                         .DBUserID = Nothing, _
                                         .Main_IsActive = True _
                                       })
      ' Any result other than Cancel is taken as a pick, and result.Fields is cast to the
      ' selector's Fields type.
      If result.Result <> DialogResult.Cancel Then
        Dim origVal = .AssignToUID
        ' Events are suppressed while the ID and display text are written, so the two writes do
        ' not each fire change handling; the change is signalled once, on the next lines.
        WFSV.IsSuppressEvents = True
        .AssignToUID = CType(result.Fields, Screens.DBUser.Selector.Fields).DBUserID
        .AssignToUIDSelector.Value = CType(result.Fields, Screens.DBUser.Selector.Fields).DisplayName
        WFSV.IsSuppressEvents = False
        ' With nullable values, <> gives Nothing when either side is Nothing, and If treats that
        ' as False, so the Xor catches changes to or from Nothing. Example: Nothing to 42 makes
        ' the first part Nothing, then True Xor False is True, so the handler fires; Nothing to
        ' Nothing gives True Xor True, which is False, so it does not.
        If origVal <> .AssignToUID OrElse (Nothing Is origVal Xor .AssignToUID Is Nothing) Then _cfg.BusinessLogic.AssignToUIDSelector_TextChanged(sender, e)
      End If
    End With
  End Sub
#End Region

#Region "TextChanged"
  ''' <summary>
  ''' Fills every field that depends on the project. Each value comes from its own
  ''' Project_SimpleList lookup, and a missing project clears that value.
  ''' </summary>
  Public Sub ProjectID_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        ' The assignee is cleared only once the screen is initialised, so values loaded while the
        ' screen is being set up are kept.
        If _cfg.IsInitialised Then
          .AssignToUID = Nothing
          .AssignToUIDSelector.Value = Nothing
        End If
        ' The selector button is usable only when both the team role and the project are known,
        ' because the selector dialog filters on both.
        If .AssignToTeamRoleID.HasValue And .ProjectID.HasValue Then
          .AssignToUIDSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Change
        Else
          .AssignToUIDSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Null
        End If
        If .ProjectID.HasValue Then
          .FrontloaderUID = RENNONOR.DataLayer.Project_SimpleList.Get(.ProjectID, ).GetSingleValue(Of Integer?)(DAL.Silos.Project_SimpleList.Fields.FRONTLOADERUID)
        Else
          .FrontloaderUID = Nothing
        End If
        If .ProjectID.HasValue Then
          .ProjectAndAffiliationFullName = RENNONOR.DataLayer.Project_SimpleList.Get(.ProjectID, ).GetSingleValue(Of String)(DAL.Silos.Project_SimpleList.Fields.PROJECTFULLNAME)
        Else
          .ProjectAndAffiliationFullName = Nothing
        End If
        If .ProjectID.HasValue Then
          .WorkflowStatusID = RENNONOR.DataLayer.Project_SimpleList.Get(.ProjectID, ).GetSingleValue(Of Integer?)(DAL.Silos.Project_SimpleList.Fields.ASSIGNEDTOWORKFLOWSTATUSID)
        Else
          .WorkflowStatusID = Nothing
        End If
        ' The status handler runs before the new workflow type is read, so it may rebuild the
        ' action list against the old type. The type handler below rebuilds it again, so the final
        ' list matches both new values.
        Me.WorkflowStatusID_TextChanged(sender, e)
        If .ProjectID.HasValue Then
          .WorkflowTypeID = RENNONOR.DataLayer.Project_SimpleList.Get(.ProjectID, ).GetSingleValue(Of Integer?)(DAL.Silos.Project_SimpleList.Fields.WORKFLOWTYPEID)
        Else
          .WorkflowTypeID = Nothing
        End If
        Me.WorkflowTypeID_TextChanged(sender, e)
        If .ProjectID.HasValue Then
          .ProjectComplexityNameTextBox.Value = RENNONOR.DataLayer.Project_SimpleList.Get(.ProjectID, ).GetSingleValue(Of String)(DAL.Silos.Project_SimpleList.Fields.PROJECTCOMPLEXITYNAME)
        Else
          .ProjectComplexityNameTextBox.Value = Nothing
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  
  ''' <summary>
  ''' Turns the manual "assigned by" override on or off. The asterisk in the labels marks the two
  ''' override fields as required, which matches the checks in Main_IsValid.
  ''' </summary>
  Public Sub IsOverrideAddedByCheckBox_ToggleStateChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If .IsOverrideAddedByCheckBox.IsChecked Then
          .OverrideAddedByUIDComboBox_Label.Caption = "Assigned By: *"
        Else
          .OverrideAddedByUIDComboBox_Label.Caption = "Assigned By: "
        End If
        If .IsOverrideAddedByCheckBox.IsChecked Then
          .OverrideAddedDateTimeDateTimePicker_Label.Caption = "Assigned Date/Time: *"
        Else
          .OverrideAddedDateTimeDateTimePicker_Label.Caption = "Assigned Date/Time: "
        End If
        ' Clearing both values when the box is unchecked means no stale override is kept. This
        ' happens before the permission refresh, so the validity check sees the cleared fields.
        If Not .IsOverrideAddedByCheckBox.IsChecked Then .OverrideAddedByUIDComboBox.SelectedValue = Nothing
        If Not .IsOverrideAddedByCheckBox.IsChecked Then .OverrideAddedDateTimeDateTimePicker.Value = Nothing
        _cfg.DataBinder.IsDirty = True
        Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.StateChanged)
        ' RefreshState runs last, and it hides or disables the override controls through their
        ' state permission when the box is unchecked.
        Me.RefreshState()
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Any change to the override user only marks the record dirty and recomputes Save and Cancel.
  ''' </summary>
  Public Sub OverrideAddedByUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.StateChanged)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  Public Sub OverrideAddedDateTimeDateTimePicker_ValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.StateChanged)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Rebuilds the workflow action list for the current status and type and clears the chosen
  ''' action. This is the same logic as WorkflowTypeID_TextChanged, so a change to either field
  ''' refreshes the list.
  ''' </summary>
  Public Sub WorkflowStatusID_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        .WorkflowActionIDComboBox.SelectedValue = Nothing
        If .WorkflowStatusID.HasValue And .WorkflowTypeID.HasValue Then
          .WorkflowActionIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Change
          ' The first argument is True only when ProjectActionID has no value. The result is kept
          ' in SCREENDATA so that the combo's data stays reachable after this call.
          SCREENDATA.WorkflowActionIDComboBox_CACHEITEM = RENNONOR.DataLayer.WorkflowAction_SimpleList.Get(Not .ProjectActionID.HasValue, _
                                                                               Nothing, _
                                                                               .WorkflowStatusID, .WorkflowTypeID)
          ' A failed load is raised as a ScreenDataException, so the catch below aborts the screen
          ' with the loader's own message.
          If Not SCREENDATA.WorkflowActionIDComboBox_CACHEITEM.Success Then
            Throw New Common.Structures.ScreenDataException(SCREENDATA.WorkflowActionIDComboBox_CACHEITEM)
          End If
          ' Events are suppressed while the combo is filled, so loading the items does not run
          ' WorkflowActionIDComboBox_SelectedValueChanged.
          WFSV.IsSuppressEvents = True
          .WorkflowActionIDComboBox.Initialize(SCREENDATA.WorkflowActionIDComboBox_CACHEITEM.Data, DAL.Silos.WorkflowAction_SimpleList.Fields.WORKFLOWACTIONID, DAL.Silos.WorkflowAction_SimpleList.Fields.WORKFLOWACTIONNAME)
          WFSV.IsSuppressEvents = False
        Else
          ' Without both status and type, the action combo gets Null dependency permission, and
          ' the list filled earlier is left in place.
          .WorkflowActionIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Null
        End If
        If .WorkflowStatusID.HasValue Then
          .WorkflowStatusNameTextBox.Value = RENNONOR.DataLayer.WorkflowStatus.Get(.WorkflowStatusID, ).GetSingleValue(Of String)(DAL.Silos.WorkflowStatus.Fields.WORKFLOWSTATUSNAME)
        Else
          .WorkflowStatusNameTextBox.Value = Nothing
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Mirrors WorkflowStatusID_TextChanged, but shows the type name instead of the status name.
  ''' </summary>
  Public Sub WorkflowTypeID_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        .WorkflowActionIDComboBox.SelectedValue = Nothing
        If .WorkflowStatusID.HasValue And .WorkflowTypeID.HasValue Then
          .WorkflowActionIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Change
          SCREENDATA.WorkflowActionIDComboBox_CACHEITEM = RENNONOR.DataLayer.WorkflowAction_SimpleList.Get(Not .ProjectActionID.HasValue, _
                                                                               Nothing, _
                                                                               .WorkflowStatusID, .WorkflowTypeID)
          If Not SCREENDATA.WorkflowActionIDComboBox_CACHEITEM.Success Then
            Throw New Common.Structures.ScreenDataException(SCREENDATA.WorkflowActionIDComboBox_CACHEITEM)
          End If
          WFSV.IsSuppressEvents = True
          .WorkflowActionIDComboBox.Initialize(SCREENDATA.WorkflowActionIDComboBox_CACHEITEM.Data, DAL.Silos.WorkflowAction_SimpleList.Fields.WORKFLOWACTIONID, DAL.Silos.WorkflowAction_SimpleList.Fields.WORKFLOWACTIONNAME)
          WFSV.IsSuppressEvents = False
        Else
          .WorkflowActionIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Null
        End If
        If .WorkflowTypeID.HasValue Then
          .WorkflowTypeNameTextBox.Value = RENNONOR.DataLayer.WorkflowType.Get(.WorkflowTypeID, ).GetSingleValue(Of String)(DAL.Silos.WorkflowType.Fields.WORKFLOWTYPENAME)
        Else
          .WorkflowTypeNameTextBox.Value = Nothing
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Derives three values from the chosen action, each through its own WorkflowAction_SimpleList
  ''' lookup. With no action chosen, the team role and status name are cleared and IsNotComplete
  ''' becomes False.
  ''' </summary>
  Public Sub WorkflowActionIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If .WorkflowActionIDComboBox.SelectedValue.HasValue Then
          .AssignToTeamRoleID = RENNONOR.DataLayer.WorkflowAction_SimpleList.Get(False, .WorkflowActionIDComboBox.SelectedValue, , ).GetSingleValue(Of Integer?)(DAL.Silos.WorkflowAction_SimpleList.Fields.ASSIGNTOTEAMROLEID)
        Else
          .AssignToTeamRoleID = Nothing
        End If
        ' The cascade clears the assignee (once initialised) and updates the selector button for
        ' the new team role.
        Me.AssignToTeamRoleID_TextChanged(sender, e)
        If .WorkflowActionIDComboBox.SelectedValue.HasValue Then
          .IsNotComplete = RENNONOR.DataLayer.WorkflowAction_SimpleList.Get(False, .WorkflowActionIDComboBox.SelectedValue, , ).GetSingleValue(Of Boolean)(DAL.Silos.WorkflowAction_SimpleList.Fields.ISNOTCOMPLETE)
        Else
          .IsNotComplete = False
        End If
        ' Refreshes the assignee label, so its asterisk follows whether this action makes an
        ' assignee required.
        Me.IsNotComplete_TextChanged(sender, e)
        If .WorkflowActionIDComboBox.SelectedValue.HasValue Then
          .AssignToWorkflowStatusNameTextBox.Value = RENNONOR.DataLayer.WorkflowAction_SimpleList.Get(False, .WorkflowActionIDComboBox.SelectedValue, , ).GetSingleValue(Of String)(DAL.Silos.WorkflowAction_SimpleList.Fields.ASSIGNTOWORKFLOWSTATUSNAME)
        Else
          .AssignToWorkflowStatusNameTextBox.Value = Nothing
        End If
        _cfg.DataBinder.IsDirty = True
        Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.StateChanged)
        
        ' The custom method runs last, after the team-role cascade has already cleared
        ' AssignToUID. An exception result aborts the screen through the catch below, and a plain
        ' message is only shown to the user.
        _cfg.CustomMethodResult = _cfg.CustomMethods.SetAssignedToUID(sender, e)
        If _cfg.CustomMethodResult.IsScreenDataException Then Throw New Common.Structures.ScreenDataException(_cfg.CustomMethodResult)
        If _cfg.CustomMethodResult.HasMessage Then
          Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
        End If
        
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Like ProjectID_TextChanged, it clears the assignee once initialised and enables the selector
  ''' only when both team role and project are set. It then shows the team role's name, or clears
  ''' the name when there is no role.
  ''' </summary>
  Public Sub AssignToTeamRoleID_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If _cfg.IsInitialised Then
          .AssignToUID = Nothing
          .AssignToUIDSelector.Value = Nothing
        End If
        If .AssignToTeamRoleID.HasValue And .ProjectID.HasValue Then
          .AssignToUIDSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Change
        Else
          .AssignToUIDSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Null
        End If
        If .AssignToTeamRoleID.HasValue Then
          .AssignToTeamRoleNameTextBox.Value = RENNONOR.DataLayer.TeamRole.Get(.AssignToTeamRoleID, , ).GetSingleValue(Of String)(DAL.Silos.TeamRole.Fields.TEAMROLENAME)
        Else
          .AssignToTeamRoleNameTextBox.Value = Nothing
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  ''' <summary>
  ''' The asterisk matches Main_IsValid, which requires an assignee only when IsNotComplete is True.
  ''' </summary>
  Public Sub IsNotComplete_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        If .IsNotComplete Then
          .AssignToUIDSelector_Label.Caption = "New File Holder: *"
        Else
          .AssignToUIDSelector_Label.Caption = "New File Holder: "
        End If
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Called directly after a selector pick as well as by events. It marks the record dirty and
  ''' recomputes Save and Cancel.
  ''' </summary>
  Public Sub AssignToUIDSelector_TextChanged(sender As Object, e As EventArgs)
    Try
      With _cfg.Fields
        _cfg.DataBinder.IsDirty = True
        Me.Main_RefreshControlPermissions(RalnoRo.WinForms.Constants.UserInteractionType.StateChanged)
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
#End Region

#Region "Refresh Control Permissions"
  Private _mainIsDirty As Boolean
  ''' <summary>
  ''' Save gets Change only when the record is both dirty and valid, and View otherwise. Cancel
  ''' always keeps Change. Neither argument is read here.
  ''' </summary>
  Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)
    With _cfg.Fields
      Dim isDirty = _cfg.DataBinder.IsDirty
      Dim isValid As Boolean = True
      If Not Me.Main_IsValid Then isValid = False
      If isDirty <> _mainIsDirty Then
        _mainIsDirty = isDirty
      End If
  
      If isDirty AndAlso isValid Then
        .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Change
      Else
        .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.View
      End If
      ' A dirty record shows "&Cancel", which gives the Alt+C access key. A clean one gets the
      ' button's default caption back.
      If Not isDirty Then
        .MainCancelButton.ResetCaption()
      Else
        .MainCancelButton.Caption = "&Cancel"
      End If
      .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Change
    End With
  End Sub
#End Region

#Region "Is Valid"
  ''' <summary>
  ''' Checks the fields in order and returns False at the first gap: project, override user and
  ''' date, workflow action, then assignee.
  ''' </summary>
  Public Function Main_IsValid() As Boolean
    With _cfg.Fields
      If Not .ProjectID.HasValue Then Return False
      ' The flag is held as Boolean?. If it has no value the outer test passes, but the inner
      ' HasValue guard stops it from failing, so each dependent field is required only when its
      ' flag is True. Example: override checked with no user selected returns False; override
      ' unchecked skips both override checks.
      Dim areDependentControlTypeVisible As Boolean? = (.IsOverrideAddedByCheckBox.IsChecked)
      If (Not areDependentControlTypeVisible.HasValue) OrElse areDependentControlTypeVisible Then
        If Not .OverrideAddedByUIDComboBox.SelectedValue.HasValue AndAlso areDependentControlTypeVisible.HasValue Then Return False
      End If
      areDependentControlTypeVisible = (.IsOverrideAddedByCheckBox.IsChecked)
      If (Not areDependentControlTypeVisible.HasValue) OrElse areDependentControlTypeVisible Then
        If Not .OverrideAddedDateTimeDateTimePicker.Value.HasValue AndAlso areDependentControlTypeVisible.HasValue Then Return False
      End If
      If Not .WorkflowActionIDComboBox.SelectedValue.HasValue Then Return False
      ' The same pattern makes AssignToUID required only when the chosen action sets
      ' IsNotComplete.
      areDependentControlTypeVisible = (.IsNotComplete)
      If (Not areDependentControlTypeVisible.HasValue) OrElse areDependentControlTypeVisible Then
        If Not .AssignToUID.HasValue AndAlso areDependentControlTypeVisible.HasValue Then Return False
      End If
      Return True
    End With
  End Function
#End Region

#Region "State"
  ''' <summary>
  ''' Builds the State from the current fields. The first two arguments are opposites taken from
  ''' whether ProjectActionID has a value, and the third comes from matching the override checkbox
  ''' against False.
  ''' </summary>
  Protected Function GetState() As State
    With _cfg.Fields
      Return New State(
          Not .ProjectActionID.HasValue,
          .ProjectActionID.HasValue,
          Common.Helpers.GeneralHelpers.ExactMatch(.IsOverrideAddedByCheckBox.IsChecked, False)
        )
    End With
  End Function
  ''' <summary>
  ''' Recomputes the State and reapplies the state permissions of the override controls and the Save
  ''' button.
  ''' </summary>
  Public Sub RefreshState()
    Try
      With _cfg.Fields
        _currentState = GetState()
        ' Each ResetState comes before any state is set, so a Null set on an earlier call is
        ' dropped when the override is turned back on.
        .MainSaveButton.ControlPermissions.ResetState()
        .OverrideAddedByUIDComboBox.ControlPermissions.ResetState()
        .OverrideAddedDateTimeDateTimePicker.ControlPermissions.ResetState()
        ' When the override is off, both override controls get Null state permission, matching the
        ' values cleared in the checkbox handler.
        If _currentState.IsNotOverrideAddedBy Then .OverrideAddedByUIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.Null
        If _currentState.IsNotOverrideAddedBy Then .OverrideAddedDateTimeDateTimePicker.ControlPermissions.StatePermissionType = Security.PermissionType.Null
        ' The permission is applied only after every state change is made, so each control is
        ' updated once with its final combination.
        .OverrideAddedByUIDComboBox.ControlPermissions.ApplyPermissionType()
        .OverrideAddedDateTimeDateTimePicker.ControlPermissions.ApplyPermissionType()
        .MainSaveButton.ControlPermissions.ApplyPermissionType()
      End With
    Catch ex As Common.Structures.ScreenDataException
      _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then
        MainForm.ScreenCriticalError(_cfg)
      End If
    End Try
  End Sub
#End Region

  ''' <summary>
  ''' Saves only when Save currently has Change permission and both the binder's pre-save step and
  ''' the custom pre-save step succeed. Once the save succeeds, it recalculates totals and then
  ''' closes or reloads.
  ''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
    Dim Success As Boolean = True
    Dim calcTotals As Boolean = False
    With _cfg
      If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Change Then
        ' If the binder's pre-save returns False, the whole save stops silently at this point.
        If _cfg.DataBinder.Main_PreSave() Then
          Try
            _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
            If Not _cfg.CustomMethodResult.Success Then
              If _cfg.CustomMethodResult.HasMessage Then Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage)
              Exit Sub
            End If
          Catch ex As Exception
            MainForm.LogCustomMethodException(ex)
            MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
            Exit Sub
          End Try
          ' Everything after this line depends on this result: closing, the first refresh, the
          ' totals and the reset refresh.
          Dim origSaveResult As Boolean = .DataBinder.Main_Save()
          If origSaveResult Then calcTotals = True
          If origSaveResult And Success Then
            ' Close-on-save only sets DialogResult to OK. A screen that neither closes nor resets
            ' is reloaded here, before the totals are run. IsInitialised is cleared first, so any
            ' handler that runs during the reload skips clearing the assignee.
            If _cfg.IsCloseOnSave Then
              .DialogForm.DialogResult = DialogResult.OK
            ElseIf Not .IsResetOnSave Then
              .IsInitialised = False
              .Refresh()
            End If
          End If
          ' Totals are recalculated after every successful save, even when the dialog is set to
          ' close, and their result is not checked here.
          If calcTotals Then _cfg.BusinessLogic.Project_CalcTotals()
          If origSaveResult And Success Then
            ' A reset-on-save screen is reloaded only after the totals, so the reload comes after
            ' the recalculation.
            If _cfg.IsResetOnSave Then
              .IsInitialised = False
              .Refresh()
            End If
          End If
        End If
      End If
    End With
  End Sub
  ''' <summary>
  ''' Cancels without any dirty check or prompt. DialogResult is set before Close, so the caller
  ''' receives Cancel.
  ''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      _cfg.DialogForm.DialogResult = DialogResult.Cancel
      _cfg.DialogForm.Close()
    End With
  End Sub

  ''' <summary>
  ''' Runs three project procedures in a fixed order for the current project. A failure does not
  ''' stop the later ones. Each failure shows its user message, and only failures that are not
  ''' validation failures are logged. Returns False if any of the three failed. Example: if the
  ''' first fails validation and the others succeed, one message is shown, nothing is logged, and
  ''' the result is False.
  ''' </summary>
  Friend Function Project_CalcTotals() As Boolean
    With _cfg.Fields
      Dim calcTotalsSuccess As Boolean = True
      Dim procResult = RENNONOR.DataLayer.ProjectQuality_Refresh.Execute(.ProjectID)
      If Not procResult.Success Then
        calcTotalsSuccess = False
        If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
        Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
      End If
      ' The result variable is reused, and each check below reads only the procedure just run.
      procResult = RENNONOR.DataLayer.Project_CalcTotals.Execute(.ProjectID, Nothing, False, False, Nothing)
      If Not procResult.Success Then
        calcTotalsSuccess = False
        If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
        Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
      End If
      procResult = RENNONOR.DataLayer.ProjectEfficiency_Refresh.Execute(False, .ProjectID, Nothing)
      If Not procResult.Success Then
        calcTotalsSuccess = False
        If procResult.IsNotValidation Then MainForm.LogScreenProcResultError(procResult)
        Helpers.MessageBoxHelper.ShowOK(procResult.UserErrorMessage)
      End If
      ' Reports False if any of the three failed, since no step sets the flag back to True.
      Return calcTotalsSuccess
    End With
  End Function
  
End Class
End Namespace
