' Implements the behaviour of the timesheet editor screen, with every handler working through the
' shared Configuration object (_cfg) to reach its Fields, DataBinder and dialog form. Field-change
' handlers mark the binder dirty and call Main_RefreshControlPermissions, which uses Main_IsValid
' to decide whether Save is enabled. Changing the timesheet type also recomputes IsInternal and
' IsProject, updates the required-field labels and calls RefreshState, which derives a State and
' makes dependent controls read-only. Nearly every handler routes exceptions to SetAbortAndClose
' and then, in Finally, calls MainForm.ScreenCriticalError whenever _cfg.IsAbortAndClose is set.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures

Namespace Timesheet.Editor
Public Class BusinessLogic

#Region "Public Properties"

    ''' <summary>
    ''' Snapshot of the record and type flags taken by the most recent RefreshState; it is Nothing
    ''' until RefreshState has run once.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State
        Get
            Return _currentState
        End Get
    End Property

#End Region


#Region "Private Properties"

    ''' <summary>
    ''' Shared screen context passed in by the constructor; every method reads and writes fields,
    ''' binder, spawn parameters and dialog state through it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Private _currentState As State

#End Region

#Region "Constructors"

    Public Sub New(config As Configuration)
        _cfg = config
    End Sub

#End Region


#Region "Methods"

    ''' <summary>
    ''' Keyboard shortcuts for the screen; each matched key returns at once, so only the first
    ''' matching rule acts.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            With _cfg           'Section Here


                'Don't Need to go below here unless we are doing some Logic
                If e.KeyCode = Keys.F7 Then
                    ' F7 passes False and F8 passes True to SelectNextControl, relative to
                    ' whichever control is active on the screen.
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    Return
                End If
                If e.KeyCode = Keys.F8 Then
                    _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    Return
                End If

                If e.KeyCode = Keys.F12 Then
                    _cfg.Fields.MainSaveButton.Highlight()
                    Return
                End If
                ' "=" binds tighter than "And", so this reads as Alt held and the key is S. Save
                ' only runs when the save button's current permission is Allow, and the key press
                ' is consumed either way.
                If (e.Alt And e.KeyCode = Keys.S) Then
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If
                    Return
                End If

                If e.KeyCode = Keys.F11 Then
                    _cfg.Fields.MainCancelButton.Highlight()
                    Return
                End If
                ' Alt+C cancels only when the cancel button is allowed;
                ' Main_RefreshControlPermissions always sets its modal permission to Allow.
                If (e.Alt And e.KeyCode = Keys.C) Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If
                    Return
                End If

            End With
        Catch _tcee As ScreenDataException

            ' ScreenDataException supplies its parameter text and user message to the abort; any
            ' other exception aborts with just the exception.
            _cfg.SetAbortAndClose(_tcee, _tcee.Message, _tcee.ParameterText, _tcee.UserErrorMessage)
        Catch _tcex As Exception

            _cfg.SetAbortAndClose(_tcex)
        Finally
            If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the client selector dialog and copies the chosen client's ID and name into the fields.
    ''' Main_IsActive is True only for a new record, where TimesheetID is Nothing.
    ''' </summary>
    Public Sub ClientIDSelectorButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields

            Dim _sr = MainForm.OpenDialog _
            (GetType(TELRAREL.Main.Screens.Client.Selector.Configuration),
             New TELRAREL.Main.Screens.Client.Selector.SpawnParameters _
                 With {.Main_IsActive = (_cfg.Fields.TimesheetID Is Nothing),
                       .ClientID = Nothing})

            ' Any result other than Cancel is taken as a selection, and the selector's fields are
            ' cast to Client.Selector.Fields.
            If Not _sr.Result = DialogResult.Cancel Then

                ' The old ID is captured before the assignment so the comparison below can detect
                ' a real change.
                Dim _previousValue = .ClientID

                ' The ID and display value are written with WFSV.IsSuppressEvents set to True.
                ' ClientIDSelector_TextChanged is then called explicitly, and only when the ID
                ' changed.
                WFSV.IsSuppressEvents = True
                .ClientID = CType(_sr.Fields, Screens.Client.Selector.Fields).ClientID
                .ClientIDSelector.Value = CType(_sr.Fields, Screens.Client.Selector.Fields).ClientName
                WFSV.IsSuppressEvents = False

                ' The two extra clauses catch a change to or from Nothing, which a plain <>
                ' comparison may not report. For example, Nothing to 5 matches the second clause,
                ' and 5 to Nothing matches the third.
                If _previousValue <> .ClientID Or
                        (_previousValue Is Nothing And Not (.ClientID Is Nothing)) Or
                        (Not (_previousValue Is Nothing) And .ClientID Is Nothing) Then
                    _cfg.BusinessLogic.ClientIDSelector_TextChanged(sender, e)
                End If

            End If

        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the project list for the current client. The project is always cleared first, so a
    ''' project from a different client can never stay selected.
    ''' </summary>
    Public Sub ClientIDSelector_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields

                .ProjectIDComboBox.SelectedValue = Nothing

                ' With a client, the project combo's dependency permission is Allow and it is
                ' filled from that client's current projects. Without a client, it becomes
                ' ReadOnly.
                If .ClientID IsNot Nothing Then

                    .ProjectIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.Allow

                    SCREENDATA.ProjectIDComboBox_CACHEITEM =
                        RENNONOR.DataLayer.Project_CurrentSimpleList.Get(.ClientID)

                    ' A failed lookup throws ScreenDataException, which the Catch below turns into
                    ' an abort and close of the screen.
                    If Not SCREENDATA.ProjectIDComboBox_CACHEITEM.Success Then _
                        Throw New ScreenDataException(SCREENDATA.ProjectIDComboBox_CACHEITEM, False, False)

                    WFSV.IsSuppressEvents = True

                    ' The list is bound with PROJECTID as the value and PROJECTFULLNAME as the
                    ' display text, with WFSV.IsSuppressEvents set to True for the duration.
                    .ProjectIDComboBox.Initialize _
                         (SCREENDATA.ProjectIDComboBox_CACHEITEM.Data,
                          Project_CurrentSimpleList.Fields.PROJECTID,
                          Project_CurrentSimpleList.Fields.PROJECTFULLNAME)

                    WFSV.IsSuppressEvents = False

                Else
                    .ProjectIDComboBox.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
                End If

                'End Section Here
                _cfg.DataBinder.IsDirty = True   ' Don't Do for load or reset
                Main_RefreshControlPermissions(UserInteractionType.BinderOperation)     ' Don't Do for load or reset
            End With
        Catch _tcee As ScreenDataException
            _cfg.SetAbortAndClose(_tcee, _tcee.Message, _tcee.ParameterText, _tcee.UserErrorMessage)
        Catch _tcex As Exception
            _cfg.SetAbortAndClose(_tcex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Like the other simple change handlers below, it only marks the binder dirty and re-evaluates
    ''' button permissions; field-specific logic belongs between the Section markers.
    ''' </summary>
    Public Sub CostCentreIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                'Section Here

                'End Section Here
                _cfg.DataBinder.IsDirty = True   ' Don't Do for load or reset
                Main_RefreshControlPermissions(UserInteractionType.BinderOperation)     ' Don't Do for load or reset
            End With
        Catch _tcee As ScreenDataException
            _cfg.SetAbortAndClose(_tcee, _tcee.Message, _tcee.ParameterText, _tcee.UserErrorMessage)
        Catch _tcex As Exception
            _cfg.SetAbortAndClose(_tcex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub TeamMemberUIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                'Section Here

                'End Section Here
                _cfg.DataBinder.IsDirty = True   ' Don't Do for load or reset
                Main_RefreshControlPermissions(UserInteractionType.BinderOperation)     ' Don't Do for load or reset
            End With
        Catch _tcee As ScreenDataException
            _cfg.SetAbortAndClose(_tcee, _tcee.Message, _tcee.ParameterText, _tcee.UserErrorMessage)
        Catch _tcex As Exception
            _cfg.SetAbortAndClose(_tcex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub TimesheetDateDatePicker_ValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                'Section Here

                'End Section Here
                _cfg.DataBinder.IsDirty = True   ' Don't Do for load or reset
                Main_RefreshControlPermissions(UserInteractionType.BinderOperation)     ' Don't Do for load or reset
            End With
        Catch _tcee As ScreenDataException
            _cfg.SetAbortAndClose(_tcee, _tcee.Message, _tcee.ParameterText, _tcee.UserErrorMessage)
        Catch _tcex As Exception
            _cfg.SetAbortAndClose(_tcex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub TimesheetHoursTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                'Section Here

                'End Section Here
                _cfg.DataBinder.IsDirty = True   ' Don't Do for load or reset
                Main_RefreshControlPermissions(UserInteractionType.BinderOperation)     ' Don't Do for load or reset
            End With
        Catch _tcee As ScreenDataException
            _cfg.SetAbortAndClose(_tcee, _tcee.Message, _tcee.ParameterText, _tcee.UserErrorMessage)
        Catch _tcex As Exception
            _cfg.SetAbortAndClose(_tcex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub TimesheetSubTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                'Section Here

                'End Section Here
                _cfg.DataBinder.IsDirty = True   ' Don't Do for load or reset
                Main_RefreshControlPermissions(UserInteractionType.BinderOperation)     ' Don't Do for load or reset
            End With
        Catch _tcee As ScreenDataException
            _cfg.SetAbortAndClose(_tcee, _tcee.Message, _tcee.ParameterText, _tcee.UserErrorMessage)
        Catch _tcex As Exception
            _cfg.SetAbortAndClose(_tcex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reacts to a new timesheet type by clearing every field that depends on it, recomputing the
    ''' type flags, and re-evaluating labels, permissions and state.
    ''' </summary>
    Public Sub TimesheetTypeIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields       'Start Section Here

                ' The client is cleared and its display refreshed in both branches, so any type
                ' change, including clearing the type, empties the client.
                If .TimesheetTypeIDComboBox.SelectedValue Is Nothing Then
                    .ClientID = Nothing
                End If

                If .TimesheetTypeIDComboBox.SelectedValue Is Nothing Then
                    _cfg.DataBinder.ClientIDSelector_SetDisplayValue()
                End If

                If .TimesheetTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .ClientID = Nothing
                End If

                If .TimesheetTypeIDComboBox.SelectedValue IsNot Nothing Then
                    _cfg.DataBinder.ClientIDSelector_SetDisplayValue()
                End If


                ' Cost centre, project and sub type are likewise set to Nothing whether or not a
                ' type is selected.
                If .TimesheetTypeIDComboBox.SelectedValue Is Nothing Then
                    .CostCentreIDComboBox.SelectedValue = Nothing
                End If

                If .TimesheetTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .CostCentreIDComboBox.SelectedValue = Nothing
                End If


                If .TimesheetTypeIDComboBox.SelectedValue Is Nothing Then
                    .ProjectIDComboBox.SelectedValue = Nothing
                End If

                If .TimesheetTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .ProjectIDComboBox.SelectedValue = Nothing
                End If

                If .TimesheetTypeIDComboBox.SelectedValue Is Nothing Then
                    .TimesheetSubTypeIDComboBox.SelectedValue = Nothing
                End If

                If .TimesheetTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .TimesheetSubTypeIDComboBox.SelectedValue = Nothing
                End If


                ' The ISINTERNAL flag is read from the TimesheetType row for the selected ID. With
                ' no type selected, IsInternal is False.
                If .TimesheetTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .IsInternal = RENNONOR.DataLayer _
                                      .TimesheetType _
                                      .Get(.TimesheetTypeIDComboBox.SelectedValue, False) _
                                      .GetSingleValue(Of Boolean)(TimesheetType.Fields.ISINTERNAL, True)
                Else
                    .IsInternal = False
                End If

                ' Called directly so the sub type label reflects the new IsInternal value before
                ' validation runs.
                IsInternal_TextChanged(sender, e)

                If .TimesheetTypeIDComboBox.SelectedValue IsNot Nothing Then
                    .IsProject = RENNONOR.DataLayer _
                                     .TimesheetType _
                                     .Get(.TimesheetTypeIDComboBox.SelectedValue, False) _
                                     .GetSingleValue(Of Boolean)(TimesheetType.Fields.ISPROJECT, True)
                Else
                    .IsProject = False
                End If

                ' Called directly to update the client and project labels; it also clears the sub
                ' type when the type is not a project type.
                IsProject_TextChanged(sender, e)
                'End Section Here

                _cfg.DataBinder.IsDirty = True   ' Don't Do for load or reset
                Main_RefreshControlPermissions(UserInteractionType.BinderOperation)     ' Don't Do for load or reset
                ' RefreshState must follow the flag updates, because GetState reads the selected
                ' type row to decide which controls become read-only.
                RefreshState()      ' Don't Do for load or reset

            End With
        Catch _tcee As ScreenDataException

            _cfg.SetAbortAndClose(_tcee, _tcee.Message, _tcee.ParameterText, _tcee.UserErrorMessage)
        Catch _tcex As Exception

            _cfg.SetAbortAndClose(_tcex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The trailing asterisk marks the sub type as required; this matches the IsInternal rule in
    ''' Main_IsValid.
    ''' </summary>
    Public Sub IsInternal_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If .IsInternal Then
                    .TimesheetSubTypeIDComboBox_Label.Caption = "Internal Task Type: *"
                Else
                    .TimesheetSubTypeIDComboBox_Label.Caption = "Internal Task Type: "
                End If
            End With
        Catch _tcee As ScreenDataException

            _cfg.SetAbortAndClose(_tcee, _tcee.Message, _tcee.ParameterText, _tcee.UserErrorMessage)
        Catch _tcex As Exception

            _cfg.SetAbortAndClose(_tcex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Client and project get the required asterisk exactly when IsProject is True, matching the
    ''' two IsProject rules in Main_IsValid.
    ''' </summary>
    Public Sub IsProject_TextChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                If .IsProject Then
                    .ClientIDSelector_Label.Caption = "Client: *"
                Else
                    .ClientIDSelector_Label.Caption = "Client: "
                End If
                If .IsProject Then
                    .ProjectIDComboBox_Label.Caption = "Project: *"
                Else
                    .ProjectIDComboBox_Label.Caption = "Project: "
                End If
                If Not .IsProject Then
                    .TimesheetSubTypeIDComboBox.SelectedValue = Nothing
                End If
            End With
        Catch _tcee As ScreenDataException
            _cfg.SetAbortAndClose(_tcee, _tcee.Message, _tcee.ParameterText, _tcee.UserErrorMessage)
        Catch _tcex As Exception
            _cfg.SetAbortAndClose(_tcex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    Public Sub ProjectIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                'Section Here

                'End Section Here
                _cfg.DataBinder.IsDirty = True   ' Don't Do for load or reset
                Main_RefreshControlPermissions(UserInteractionType.BinderOperation)     ' Don't Do for load or reset
            End With
        Catch _tcee As ScreenDataException
            _cfg.SetAbortAndClose(_tcee, _tcee.Message, _tcee.ParameterText, _tcee.UserErrorMessage)
        Catch _tcex As Exception
            _cfg.SetAbortAndClose(_tcex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sets the modal permissions of Save, Cancel and Delete from the binder's dirty flag, the
    ''' validity of the fields and whether the record already exists.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields      'Start Section Here

            Dim _isDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim _isValid As Boolean = True
            ' Static, so its value persists between calls; it only ever records the most recent
            ' dirty flag.
            Static _isDirty_Last As Boolean

            If Not Main_IsValid() Then _isValid = False

            If _isDirty <> _isDirty_Last Then _isDirty_Last = _isDirty

            ' Save is allowed only when the record is dirty and valid. For example, a dirty record
            ' with no team member selected leaves Save denied.
            If _isDirty AndAlso _isValid <> False Then
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
            Else
                .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
            End If

            ' Cancel is always allowed. It shows "&Cancel" while there are unsaved changes and its
            ' reset caption otherwise.
            If Not _isDirty Then
                .MainCancelButton.ResetCaption()
            Else
                .MainCancelButton.Caption = "&Cancel"
            End If
            .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Allow


            ' Delete is allowed only for an existing record, where TimesheetID is set.
            If .TimesheetID IsNot Nothing Then
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Allow
            Else
                .MainDeleteButton.ControlPermissions.ModalPermissionType = PermissionType.Deny
            End If

            'End Section Here

        End With
    End Sub

    ''' <summary>
    ''' Returns False at the first missing required value. For example, with IsProject True and no
    ''' ClientID it returns False before any other check runs.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            'Section Here

            If .IsProject AndAlso .ClientID Is Nothing Then Return False
            If .TeamMemberUIDComboBox.SelectedValue Is Nothing Then Return False
            If .TimesheetDateDatePicker.Value Is Nothing Then Return False
            If .TimesheetHoursTextBox.Value Is Nothing Then Return False
            ' Sub type is required only for internal types, and client and project only for
            ' project types; team member, date, hours and type are always required.
            If .IsInternal AndAlso .TimesheetSubTypeIDComboBox.SelectedValue Is Nothing Then Return False
            If .TimesheetTypeIDComboBox.SelectedValue Is Nothing Then Return False
            If .IsProject AndAlso .ProjectIDComboBox.SelectedValue Is Nothing Then Return False
            Return True

        End With
    End Function

    ''' <summary>
    ''' Builds a State from whether the record is new or existing, plus two flags that are True when
    ''' no type is selected or the selected row's ISINTERNAL or ISPROJECT flag is False.
    ''' </summary>
    Protected Function GetState() As State
        With _cfg.Fields
            Return _
                New State _
                        (.TimesheetID Is Nothing,
                         .TimesheetID IsNot Nothing,
                         .TimesheetTypeIDComboBox.SelectedValue Is Nothing OrElse GeneralHelpers.ExactMatch(.TimesheetTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TimesheetType.Fields.ISINTERNAL), False),
                         .TimesheetTypeIDComboBox.SelectedValue Is Nothing OrElse GeneralHelpers.ExactMatch(.TimesheetTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(TimesheetType.Fields.ISPROJECT), False))
        End With
    End Function

    ''' <summary>
    ''' Recomputes the state and reapplies state-driven permissions. The steps run in a fixed order:
    ''' reset each control, set ReadOnly where the state requires it, then apply.
    ''' </summary>
    Public Sub RefreshState()
        Try
            With _cfg.Fields    'SECTION: Log_Statement

                _currentState = GetState()

                ' Resetting first stops a ReadOnly set under an earlier state from surviving a
                ' type change. Save and Delete are reset and reapplied but get no state rule here.
                .MainSaveButton.ControlPermissions.ResetState()
                .MainDeleteButton.ControlPermissions.ResetState()
                .ClientIDSelector.ControlPermissions.ResetState()
                .ClientIDSelector_Button.ControlPermissions.ResetState()
                .CostCentreIDComboBox.ControlPermissions.ResetState()
                .TeamMemberUIDComboBox.ControlPermissions.ResetState()
                .TimesheetDateDatePicker.ControlPermissions.ResetState()
                .TimesheetSubTypeIDComboBox.ControlPermissions.ResetState()
                .TimesheetTypeIDComboBox.ControlPermissions.ResetState()
                .ProjectIDComboBox.ControlPermissions.ResetState()

                ' Client, its selector button and project are read-only unless the type is a
                ' project type; cost centre and sub type are read-only unless it is internal.
                If CurrentState.TimesheetTypeID_IsNotProject Then
                    .ClientIDSelector.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If CurrentState.TimesheetTypeID_IsNotProject Then
                    .ClientIDSelector_Button.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If CurrentState.TimesheetTypeID_IsNotInternal Then
                    .CostCentreIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If CurrentState.TimesheetTypeID_IsNotProject Then
                    .ProjectIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                ' On an existing record, team member, date and type are locked, so those keys of a
                ' saved timesheet cannot be changed here.
                If CurrentState.Edit Then
                    .TeamMemberUIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If CurrentState.Edit Then
                    .TimesheetDateDatePicker.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If CurrentState.TimesheetTypeID_IsNotInternal Then
                    .TimesheetSubTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If CurrentState.Edit Then
                    .TimesheetTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                ' Applying after all state permissions are set lets each control combine its state
                ' permission with its other permission types in one pass.
                .ClientIDSelector.ControlPermissions.ApplyPermissionType()
                .ClientIDSelector_Button.ControlPermissions.ApplyPermissionType()
                .CostCentreIDComboBox.ControlPermissions.ApplyPermissionType()
                .TeamMemberUIDComboBox.ControlPermissions.ApplyPermissionType()
                .TimesheetDateDatePicker.ControlPermissions.ApplyPermissionType()
                .TimesheetSubTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .TimesheetTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                .ProjectIDComboBox.ControlPermissions.ApplyPermissionType()

                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()
                'SECTION_END

            End With

        Catch _tcee As ScreenDataException
            _cfg.SetAbortAndClose(_tcee, _tcee.Message, _tcee.ParameterText, _tcee.UserErrorMessage)

        Catch _tcex As Exception
            _cfg.SetAbortAndClose(_tcex)

        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Saves only when Save is allowed and Main_PreSave returns True; because of AndAlso, Main_Save
    ''' is not attempted if either fails. _isValid stays True throughout.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim _isValid As Boolean = True
        With _cfg.Fields

            If _
                    .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Allow AndAlso
                    _cfg.DataBinder.Main_PreSave Then
                Dim _success = _cfg.DataBinder.Main_Save
                If _success And _isValid Then

                    ' After a successful save the screen either closes with OK or, unless
                    ' reset-on-save is set, reloads the record using the TimesheetID held in the
                    ' fields after the save.
                    If _cfg.IsCloseOnSave Then
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    Else

                        If Not _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.TimesheetID = .TimesheetID
                            _cfg.Refresh()
                        End If

                    End If
                End If

                ' This runs separately from the close branch, so a successful save with
                ' IsResetOnSave set always reinitialises the screen without carrying the
                ' TimesheetID forward.
                If _success And _isValid AndAlso _cfg.IsResetOnSave Then
                    _cfg.IsInitialised = False
                    _cfg.Refresh()
                End If

            End If

        End With
    End Sub

    ''' <summary>
    ''' Sets Cancel as the dialog result and closes the form explicitly; it does not check for
    ''' unsaved changes.
    ''' </summary>
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

    ''' <summary>
    ''' Deletes only after the user answers Yes. The dialog result becomes OK only if
    ''' DataBinder.Delete returns True; otherwise the screen stays open.
    ''' </summary>
    Public Sub DeleteButton_Click(sender As Object, e As EventArgs)
        With _cfg.Fields
            If MessageBoxHelper.ShowYesNo _
                   ("Are you sure you want to delete this record and all associated data?",
                    False) = DialogResult.Yes Then

                If _cfg.DataBinder.Delete Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If

            End If
        End With
    End Sub

#End Region


End Class
End Namespace
