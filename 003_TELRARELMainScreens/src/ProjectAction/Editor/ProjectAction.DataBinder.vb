' Loads a project action into the editor's controls and saves it back through the data layer.
' Every method works through the configuration given to the constructor, whose Fields object holds
' both the screen controls and the key values. RefreshControls runs in one of two modes. When
' ProjectActionID has a value, it reads each field from the cached record. When it does not (spawn
' mode), it derives fields from the spawn project, its workflow status and type, and the chosen
' workflow action. Main_PreSave gathers messages before Main_Save writes the record, stores the
' returned ID and clears IsDirty.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.Silos.Organization
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Controls.WinFormsUserControl

Namespace ProjectAction.Editor
''' <summary>
''' Binds one project action editor screen; it holds no data of its own beyond the dirty flag, and
''' everything else lives in the shared configuration.
''' </summary>
Public Class DataBinder

    ''' <summary>
    ''' Supplies Fields, the IsInitialised and IsAbortAndClose flags, the spawn parameters, the
    ''' custom methods and their last result; Main_Save also writes the row version flag back into
    ''' it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "IsDirty"

    ''' <summary>
    ''' Cleared at construction, after a complete refresh and after a successful save; no code in
    ''' this class sets it to True.
    ''' </summary>
    Private _IsDirty As Boolean = False

    Public Property IsDirty() As Boolean
        Get
            Return _IsDirty
        End Get
        Set(ByVal value As Boolean)
            _IsDirty = value
        End Set
    End Property

#End Region

    Public Sub New(configuration As Configuration)
        _cfg = configuration
        IsDirty = False
    End Sub

    Private Sub LoadScreenData()

    End Sub

    ''' <summary>
    ''' Fills every field in a fixed order, because later steps read values set by earlier ones, for
    ''' example WorkflowStatusID and WorkflowTypeID before the action list, and the selected action
    ''' before the team role.
    ''' </summary>
    Public Sub RefreshControls()
        With _cfg.Fields
            ' Events stay suppressed while controls are filled so that setting values here does
            ' not fire change handlers. Every exit path below must turn suppression back off.
            WFSV.IsSuppressEvents = True
            Try

#Region "DEFAULTS"
            ' Blanks the fields only on the first pass, before the configuration is initialised;
            ' later refreshes keep the current values as a base.
            If Not _cfg.IsInitialised Then
                .PrevAssignToTeamRoleID = Nothing
                .ProjectActionID = Nothing
                .ProjectID = Nothing
                .IsOverrideAddedByCheckBox.IsChecked = False
                .OverrideAddedByUIDComboBox.SelectedValue = Nothing
                .OverrideAddedDateTimeDateTimePicker.Value = Nothing
                .FrontloaderUID = Nothing
                .ProjectAndAffiliationFullName = Nothing
                .WorkflowStatusID = Nothing
                .WorkflowTypeID = Nothing
                .ProjectComplexityNameTextBox.Value = Nothing
                .WorkflowActionIDComboBox.SelectedValue = Nothing
                .WorkflowStatusNameTextBox.Value = Nothing
                .WorkflowTypeNameTextBox.Value = Nothing
                .AssignToTeamRoleID = Nothing
                .IsNotComplete = False
                .AssignToTeamRoleNameTextBox.Value = Nothing
                .AssignToUID = Nothing
                .AssignToWorkflowStatusNameTextBox.Value = Nothing
            End If
#End Region

            'OBTAIN SCREEN DATA
            LoadScreenData()

            'IF WE ARE SUPPOSED TO ABORT, DO SO JUST BEFORE CACHING
            If _cfg.IsAbortAndClose Then
                ' Exit Sub leaves the Try without reaching the reset at the end, so suppression
                ' has to be turned off here by hand.
                WFSV.IsSuppressEvents = False
                Exit Sub
            End If

            'OBTAIN CACHED DATA EVERY TIME REGARDLESS OF PUBLICATIONS
            If .ProjectActionID.HasValue Then .PrevAssignToTeamRoleID = ScreenData.CacheItem.GetSingleValue(Of Integer?)(Silos.ProjectAction.Fields.ASSIGNTOTEAMROLEID, True)
            If .ProjectActionID.HasValue Then .ProjectID = ScreenData.CacheItem.GetSingleValue(Of Integer?)(Silos.ProjectAction.Fields.PROJECTID, True)

            'IF WE ARE IN SPAWN MODE, WE USE THIS TO SET UP THE INITIAL VALUE BEFORE THE DATA GETS CACHED
            If Not .ProjectActionID.HasValue AndAlso Not _cfg.IsInitialised Then
                ' Spawn mode takes the project from the spawn parameters only on the first pass;
                ' later refreshes reuse the ProjectID already set.
                .ProjectID = _cfg.SpawnParameters.ProjectID
            End If

            '======== REPORTING CACHING ========
            If .ProjectActionID.HasValue Then .IsOverrideAddedByCheckBox.IsChecked = ScreenData.CacheItem.GetSingleValue(Of Boolean)(Silos.ProjectAction.Fields.ISOVERRIDEADDEDBY, True)
            '======== REPORTING CACHING ========
            If Not .ProjectActionID.HasValue AndAlso Not _cfg.IsInitialised Then
                .IsOverrideAddedByCheckBox.IsChecked = False
            End If
            ' An asterisk marks the assigned-by and assigned-date captions as required while the
            ' override box is checked; unchecked gives "Assigned By: " with no asterisk.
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
            ' The user list is reloaded on every refresh, passing True as the last argument when
            ' no action ID exists yet; a failed load throws, and the Catch below restores events
            ' before rethrowing.
            ScreenData.OverrideAddedByUIDComboBox_CACHEITEM = RENNONOR.DataLayer.DBUser_SimpleList.Get(Nothing, Nothing, Not .ProjectActionID.HasValue)
            If Not ScreenData.OverrideAddedByUIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(ScreenData.OverrideAddedByUIDComboBox_CACHEITEM, False, False)
            .OverrideAddedByUIDComboBox.Initialize _
            (ScreenData.OverrideAddedByUIDComboBox_CACHEITEM.Data, Silos.DBUser_SimpleList.Fields.DBUSERID, Silos.DBUser_SimpleList.Fields.DISPLAYNAME)
            If .ProjectActionID.HasValue Then .OverrideAddedByUIDComboBox.SelectedValue = ScreenData.CacheItem.GetSingleValue(Of Integer?)(Silos.ProjectAction.Fields.OVERRIDEADDEDBYUID, True)
            '======== REPORTING CACHING ========
            If .ProjectActionID.HasValue Then .OverrideAddedDateTimeDateTimePicker.Value = ScreenData.CacheItem.GetSingleValue(Of Date?)(Silos.ProjectAction.Fields.OVERRIDEADDEDDATETIME, True)
            '======== REPORTING CACHING ========
            If .ProjectActionID.HasValue Then .FrontloaderUID = ScreenData.CacheItem.GetSingleValue(Of Integer?)(Silos.ProjectAction.Fields.FRONTLOADERUID, True)
            ' Spawn mode fills the frontloader, full name, status, type and complexity from the
            ' project's simple list row; each line fetches that row again through its own Get
            ' call.
            If Not .ProjectActionID.HasValue AndAlso .ProjectID.HasValue Then .FrontloaderUID = CType(RENNONOR.DataLayer.Project_SimpleList.Get(.ProjectID, Nothing, False, False), CacheItem).GetSingleValue(Of Integer?)(Silos.Project_SimpleList.Fields.FRONTLOADERUID, True)
            '======== REPORTING CACHING ========
            If .ProjectActionID.HasValue Then .ProjectAndAffiliationFullName = ScreenData.CacheItem.GetSingleValue(Of String)(Silos.ProjectAction.Fields.PROJECTANDAFFILIATIONFULLNAME, True)
            If Not .ProjectActionID.HasValue AndAlso .ProjectID.HasValue Then .ProjectAndAffiliationFullName = CType(RENNONOR.DataLayer.Project_SimpleList.Get(.ProjectID, Nothing, False, False), CacheItem).GetSingleValue(Of String)(Silos.Project_SimpleList.Fields.PROJECTFULLNAME, True)
            '======== REPORTING CACHING ========
            If .ProjectActionID.HasValue Then .WorkflowStatusID = ScreenData.CacheItem.GetSingleValue(Of Integer?)(Silos.ProjectAction.Fields.WORKFLOWSTATUSID, True)
            If Not .ProjectActionID.HasValue AndAlso .ProjectID.HasValue Then .WorkflowStatusID = CType(RENNONOR.DataLayer.Project_SimpleList.Get(.ProjectID, Nothing, False, False), CacheItem).GetSingleValue(Of Integer?)(Silos.Project_SimpleList.Fields.ASSIGNEDTOWORKFLOWSTATUSID, True)
            '======== REPORTING CACHING ========
            If .ProjectActionID.HasValue Then .WorkflowTypeID = ScreenData.CacheItem.GetSingleValue(Of Integer?)(Silos.ProjectAction.Fields.WORKFLOWTYPEID, True)
            If Not .ProjectActionID.HasValue AndAlso .ProjectID.HasValue Then .WorkflowTypeID = CType(RENNONOR.DataLayer.Project_SimpleList.Get(.ProjectID, Nothing, False, False), CacheItem).GetSingleValue(Of Integer?)(Silos.Project_SimpleList.Fields.WORKFLOWTYPEID, True)
            '======== REPORTING CACHING ========
            If .ProjectActionID.HasValue Then .ProjectComplexityNameTextBox.Value = ScreenData.CacheItem.GetSingleValue(Of String)(Silos.ProjectAction.Fields.PROJECTCOMPLEXITYNAME, True)
            If Not .ProjectActionID.HasValue AndAlso .ProjectID.HasValue Then .ProjectComplexityNameTextBox.Value = CType(RENNONOR.DataLayer.Project_SimpleList.Get(.ProjectID, Nothing, False, False), CacheItem).GetSingleValue(Of String)(Silos.Project_SimpleList.Fields.PROJECTCOMPLEXITYNAME, True)
            ' Actions can be chosen only when both status and type are known, because the action
            ' list is filtered by them; otherwise the combo is made read-only and is not loaded.
            If .WorkflowStatusID.HasValue And .WorkflowTypeID.HasValue Then
                .WorkflowActionIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.Update

                ScreenData.WorkflowActionIDComboBox_CACHEITEM = RENNONOR.DataLayer.WorkflowAction_SimpleList.Get(Not .ProjectActionID.HasValue, Nothing, _cfg.Fields.WorkflowStatusID, _cfg.Fields.WorkflowTypeID)
                If Not ScreenData.WorkflowActionIDComboBox_CACHEITEM.Success Then Throw New ScreenDataException(ScreenData.WorkflowActionIDComboBox_CACHEITEM, False, False)
                .WorkflowActionIDComboBox.Initialize _
                (ScreenData.WorkflowActionIDComboBox_CACHEITEM.Data, Silos.WorkflowAction_SimpleList.Fields.WORKFLOWACTIONID, Silos.WorkflowAction_SimpleList.Fields.WORKFLOWACTIONNAME)
            Else
                .WorkflowActionIDComboBox.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
            End If
            '======== REGULAR CACHING ========
            If .ProjectActionID.HasValue Then .WorkflowActionIDComboBox.SelectedValue = ScreenData.CacheItem.GetSingleValue(Of Integer?)(Silos.ProjectAction.Fields.WORKFLOWACTIONID, True)
            ' In spawn mode, once an action is selected, the custom method works out the file
            ' holder from the combo, and any message it returns is shown to the user.
            If Not .ProjectActionID.HasValue AndAlso .WorkflowActionIDComboBox.SelectedValue.HasValue Then
                _cfg.CustomMethodResult = _cfg.CustomMethods.SetAssignedToUID(.WorkflowActionIDComboBox, Nothing)
                If _cfg.CustomMethodResult.HasMessage Then MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
            End If
            '======== REPORTING CACHING ========
            If .ProjectActionID.HasValue Then .WorkflowStatusNameTextBox.Value = ScreenData.CacheItem.GetSingleValue(Of String)(Silos.ProjectAction.Fields.WORKFLOWSTATUSNAME, True)
            If Not .ProjectActionID.HasValue AndAlso .WorkflowStatusID.HasValue Then .WorkflowStatusNameTextBox.Value = CType(RENNONOR.DataLayer.WorkflowStatus.Get(.WorkflowStatusID, False), CacheItem).GetSingleValue(Of String)(Silos.WorkflowStatus.Fields.WORKFLOWSTATUSNAME, True)
            '======== REPORTING CACHING ========
            If .ProjectActionID.HasValue Then .WorkflowTypeNameTextBox.Value = ScreenData.CacheItem.GetSingleValue(Of String)(Silos.ProjectAction.Fields.WORKFLOWTYPENAME, True)
            If Not .ProjectActionID.HasValue AndAlso .WorkflowTypeID.HasValue Then .WorkflowTypeNameTextBox.Value = CType(RENNONOR.DataLayer.WorkflowType.Get(.WorkflowTypeID, Nothing), CacheItem).GetSingleValue(Of String)(Silos.WorkflowType.Fields.WORKFLOWTYPENAME, True)
            '======== REPORTING CACHING ========
            If .ProjectActionID.HasValue Then .AssignToTeamRoleID = ScreenData.CacheItem.GetSingleValue(Of Integer?)(Silos.ProjectAction.Fields.ASSIGNTOTEAMROLEID, True)
            ' A new action takes its team role, completion flag and target status name from the
            ' selected workflow action's row, which is fetched separately for each value.
            If Not .ProjectActionID.HasValue AndAlso .WorkflowActionIDComboBox.SelectedValue.HasValue Then .AssignToTeamRoleID = CType(RENNONOR.DataLayer.WorkflowAction_SimpleList.Get(False, .WorkflowActionIDComboBox.SelectedValue, Nothing, Nothing), CacheItem).GetSingleValue(Of Integer?)(Silos.WorkflowAction_SimpleList.Fields.ASSIGNTOTEAMROLEID, True)
            '======== REPORTING CACHING ========
            If .ProjectActionID.HasValue Then .IsNotComplete = ScreenData.CacheItem.GetSingleValue(Of Boolean)(Silos.ProjectAction.Fields.ISNOTCOMPLETE, True)
            If Not .ProjectActionID.HasValue AndAlso .WorkflowActionIDComboBox.SelectedValue.HasValue Then .IsNotComplete = CType(RENNONOR.DataLayer.WorkflowAction_SimpleList.Get(False, .WorkflowActionIDComboBox.SelectedValue, Nothing, Nothing), CacheItem).GetSingleValue(Of Boolean)(Silos.WorkflowAction_SimpleList.Fields.ISNOTCOMPLETE, True)
            ' The file holder caption gets an asterisk when the action leaves the project not
            ' complete, so a holder is needed in that case.
            If .IsNotComplete Then
                .AssignToUIDSelector_Label.Caption = "New File Holder: *"
            Else
                .AssignToUIDSelector_Label.Caption = "New File Holder: "
            End If
            '======== REPORTING CACHING ========
            If .ProjectActionID.HasValue Then .AssignToTeamRoleNameTextBox.Value = ScreenData.CacheItem.GetSingleValue(Of String)(Silos.ProjectAction.Fields.ASSIGNTOTEAMROLENAME, True)
            If Not .ProjectActionID.HasValue AndAlso .AssignToTeamRoleID.HasValue Then .AssignToTeamRoleNameTextBox.Value = CType(RENNONOR.DataLayer.TeamRole.Get(.AssignToTeamRoleID, False, False), CacheItem).GetSingleValue(Of String)(Silos.TeamRole.Fields.TEAMROLENAME, True)
            ' The holder selector button is editable only when both a team role and a project are
            ' known, since both are needed to pick a holder.
            If .AssignToTeamRoleID.HasValue And .ProjectID.HasValue Then
                .AssignToUIDSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.Update
            Else
                .AssignToUIDSelector_Button.ControlPermissions.DependencyPermissionType = Security.PermissionType.ReadOnly
            End If
            '======== REGULAR CACHING ========
            If .ProjectActionID.HasValue Then .AssignToUID = ScreenData.CacheItem.GetSingleValue(Of Integer?)(Silos.ProjectAction.Fields.ASSIGNTOUID, True)
            ' Runs in both modes, so the selector always shows the name for whatever AssignToUID
            ' holds at this point, or stays blank.
            AssignToUIDSelector_SetDisplayValue()
            '======== REPORTING CACHING ========
            If .ProjectActionID.HasValue Then .AssignToWorkflowStatusNameTextBox.Value = ScreenData.CacheItem.GetSingleValue(Of String)(Silos.ProjectAction.Fields.ASSIGNTOWORKFLOWSTATUSNAME, True)
            If Not .ProjectActionID.HasValue AndAlso .WorkflowActionIDComboBox.SelectedValue.HasValue Then .AssignToWorkflowStatusNameTextBox.Value = CType(RENNONOR.DataLayer.WorkflowAction_SimpleList.Get(False, .WorkflowActionIDComboBox.SelectedValue, Nothing, Nothing), CacheItem).GetSingleValue(Of String)(Silos.WorkflowAction_SimpleList.Fields.ASSIGNTOWORKFLOWSTATUSNAME, True)

            ' Success path: turn events back on and mark the screen clean, because the values just
            ' loaded are not user edits.
            WFSV.IsSuppressEvents = False
            IsDirty = False
            Catch
                ' Any exception from a lookup or a custom method still turns events back on, then
                ' rethrows to the caller unchanged.
                WFSV.IsSuppressEvents = False
                Throw
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Records the picker's current value as its initial value; run after RefreshControls so the
    ''' baseline is the loaded date rather than the default.
    ''' </summary>
    Public Sub SetControlInitialValues()
        With _cfg.Fields
            .OverrideAddedDateTimeDateTimePicker.InitialValue = .OverrideAddedDateTimeDateTimePicker.Value
        End With
    End Sub

    ''' <summary>
    ''' Looks up the user for AssignToUID and shows the display name from the first row; an unknown
    ''' ID shows blank, and a failed lookup throws ScreenDataException.
    ''' </summary>
    Public Sub AssignToUIDSelector_SetDisplayValue()
        With _cfg.Fields
            If .AssignToUID.HasValue Then
                Dim itm As CacheItem = RENNONOR.DataLayer.DBUser_Search.Get(.AssignToUID, Nothing, Nothing, Nothing, False)
                If Not itm.Success Then Throw New ScreenDataException(itm, False, False)
                If Not itm.IsEmpty Then
                    .AssignToUIDSelector.Value = itm.Data.Rows(0).Field(Of String)(Silos.DBUser_Search.Fields.DISPLAYNAME)
                Else
                    .AssignToUIDSelector.Value = Nothing
                End If
            Else
                .AssignToUIDSelector.Value = Nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' The subtitle is the project and affiliation full name set by RefreshControls, so it is
    ''' Nothing before a project is known.
    ''' </summary>
    Public Function GetScreenSubTitle() As String
        GetScreenSubTitle = _cfg.Fields.ProjectAndAffiliationFullName
    End Function

    ''' <summary>
    ''' Returns True only when no validation message was collected; any messages are shown together,
    ''' one per line, joined with CRLF.
    ''' </summary>
    Public Function Main_PreSave() As Boolean
        With _cfg.Fields

#Region "DEFAULT CONTROL VALUES"
#End Region

            Main_PreSave = True
            Dim validationStrs As List(Of String)
            validationStrs = New List(Of String)

            'SHOW ALL ERROR MESSAGES TO THE USER
            If validationStrs.Count > 0 Then
                MessageBoxHelper.ShowOK(String.Join(vbCrLf, validationStrs), False)
            End If
            Return (validationStrs.Count = 0)
        End With
    End Function

    Public Function Main_Save() As Boolean

        With _cfg.Fields

            Dim result As ProcResult
            ' ProjectActionID is passed as it stands, so Nothing goes to the data layer for a new
            ' record; IsChecked is read through .Value and so must hold a value here.
            result = RENNONOR.DataLayer.ProjectAction.Save _
            (.ProjectActionID, .ProjectID, .WorkflowActionIDComboBox.SelectedValue, .AssignToUID, .IsOverrideAddedByCheckBox.IsChecked.Value, .OverrideAddedByUIDComboBox.SelectedValue, .OverrideAddedDateTimeDateTimePicker.Value)
            If result.Success Then

                'STORE THE VALUE RETURNED FROM THE DAL
                .ProjectActionID = result.ReturnValue

                'WE ARE DONE SAVING, SO REFLECT THAT IN THE ISDIRTY PROPERTY
                IsDirty = False
            Else
                ' Non-validation failures are logged with the method name; validation and other
                ' failures both show the user error message.
                If result.IsNotValidation Then MainForm.LogScreenProcResultError(result, "C:\ProjectsSVN\TELRAREL\TELRAREL.Main\Screens\Gen\ProjectAction\ProjectAction.Editor\DataBinder.vb", "Main_Save")
                MessageBoxHelper.ShowOK(result.UserErrorMessage(Nothing, Nothing), False)
            End If

            'PASS THE RECALIBRATION FLAG BACK UP TO THE PARENT FORM
            _cfg.HasRowVersionValidation = result.HasRowVersionValidation

            ' The caller gets the data layer's success flag; on failure, IsDirty and
            ' ProjectActionID are left as they were.
            Return result.Success

        End With
    End Function

End Class
End Namespace
