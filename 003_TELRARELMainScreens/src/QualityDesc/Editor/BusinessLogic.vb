' Runs a quality description edit dialog. It handles keyboard shortcuts and change events, and it
' works out when Save, Cancel and Delete may be used. Each change handler sets the shared
' DataBinder.IsDirty flag and then calls Main_RefreshControlPermissions. That method combines the
' flag with Main_IsValid to set the closing buttons' modal permissions. RefreshState builds a
' new-or-edit State from whether QualityDescID has a value, then resets and applies the state
' permissions of the input controls and the Save and Delete buttons. Errors in the keyboard
' handler, the change handlers and RefreshState set abort-and-close on the configuration, and
' their Finally blocks report this to the main form.
Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers

Namespace QualityDesc.Editor
Public Class BusinessLogic
    '#### BEGIN OF SCREEN BEHAVIOUR ####
    '#### BUSINESS LOGIC
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Assigned only in RefreshState, through its backing field, so it reflects the QualityDescID
    ''' as of the last RefreshState call.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

    '#### USER NEEDS EXTENSION 
    Public Sub New(ByVal config As Configuration)
        _cfg = config
    End Sub

    ''' <summary>
    ''' Maps function keys and Alt combinations to focus moves or button actions; keys not matched
    ''' here are left to the field-level handlers.
    ''' </summary>
    Public Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
    Try
        With _cfg
            If e.KeyCode = Keys.F7 Then 'Next textbox
                ' F7 and F8 differ only in the Boolean passed here, False for F7 and True for F8.
                _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl(), Control), False)

            ElseIf e.KeyCode = Keys.F8 Then 'Previous textbox
                _cfg.SelectNextControl(CType(_cfg.Screen.ActiveControl(), Control), True)

            ElseIf e.KeyCode = Keys.F12 Then 'Don't let XP windows have their help
                ' F12 only highlights the Save button; it does not save.
                _cfg.Fields.MainSaveButton.Highlight()

            ElseIf e.Alt And e.KeyCode = Keys.S Then 'Save
                ' Alt+S does nothing unless the Save button's current permission is Active, so the
                ' keyboard cannot bypass a disabled button.
                If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Active Then
                    .Fields.MainSaveButton.Select()
                    .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If

            ElseIf e.KeyCode = Keys.F11 Then 'Cancel
                _cfg.Fields.MainCancelButton.Highlight()

            ElseIf e.Alt And e.KeyCode = Keys.C Then
                If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Active Then
                    .Fields.MainCancelButton.Select()
                    ' CancelButton_Click has no permission check of its own, so this guard is the
                    ' only gate on the Alt+C path.
                    .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If

            Else
                'All other keydowns checked at field level

            End If
        End With

    Catch ex As ScreenDataException
        ' A ScreenDataException passes its parameter text and user message on to the abort; other
        ' exceptions pass only the exception.
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
    Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
    Finally
        If _cfg.IsAbortAndClose Then
            ' The Finally block runs after either catch, and also without an error if
            ' abort-and-close was already set, so the critical-error report is raised from here.
            My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
    End Try


    End Sub

    ''' <summary>
    ''' Any edit marks the record dirty, even one that restores the original text, and then
    ''' recomputes which buttons are usable.
    ''' </summary>
    Public Sub CommsQualityDescTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
        With _cfg.Fields
            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.Changed)
        End With

    Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
    Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
    Finally
        If _cfg.IsAbortAndClose Then
            My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
    End Try

    End Sub

    ''' <summary>
    ''' Same pattern as the text boxes: changing the selected value marks the record dirty and
    ''' refreshes the button permissions.
    ''' </summary>
    Public Sub JobTitleGroupIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
        With _cfg.Fields
            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.Changed)
        End With

    Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
    Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
    Finally
        If _cfg.IsAbortAndClose Then
            My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
    End Try

    End Sub

    Public Sub PaperQualityDescTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
        With _cfg.Fields
            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.Changed)
        End With

    Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
    Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
    Finally
        If _cfg.IsAbortAndClose Then
            My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
    End Try

    End Sub

    Public Sub TeamRoleIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
        With _cfg.Fields
            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.Changed)
        End With

    Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
    Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
    Finally
        If _cfg.IsAbortAndClose Then
            My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
    End Try

    End Sub

    Public Sub WorkQualityDescTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Try
        With _cfg.Fields
            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(UserInteractionType.Changed)
        End With

    Catch ex As ScreenDataException
        _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
        Exit Sub
    Catch ex As Exception
        _cfg.SetAbortAndClose(ex)
        Exit Sub
    Finally
        If _cfg.IsAbortAndClose Then
            My.Forms.MainForm.ScreenCriticalError(_cfg)
        End If
    End Try

    End Sub

    ''' <summary>
    ''' Holds the dirty value from the previous refresh; it is written only in
    ''' Main_RefreshControlPermissions.
    ''' </summary>
    Private _isdirty As Boolean 'used to capture previous dirty value 
    ''' <summary>
    ''' Sets modal permissions from the dirty flag, the field validity and whether a record ID
    ''' exists. For example, if the record is dirty but no team role is selected, Save gets None
    ''' while Cancel stays Active.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional ByVal gridName As String = Nothing)
        With _cfg.Fields
            Dim IsDirty As Boolean = _cfg.DataBinder.IsDirty
            Dim ValuesValid As Boolean = True

            ' Validity is computed on every refresh but only affects Save when the record is
            ' dirty.
            If Not Main_IsValid() Then ValuesValid = False

            'DO NOT CHANGE UNLESS NECESSARY - Breaks ESC and initialisation

            If IsDirty <> _isdirty Then
                'IMPORTANT - Necessary to prevent the menus from diming the ESC and SHIFT keys
                'Only do Enabling on change - do disabling to reset
                _isdirty = IsDirty
            End If

            ' Save is Active only when the record is both dirty and valid; any other combination
            ' gives None.
            Select Case IsDirty
                Case True
                    If ValuesValid Then
                        .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Active
                    Else
                        .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.None
                    End If

                Case Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.None
            End Select

            'Always put PreValidationPermission to None on a cancel button, then let the ModalPErmission take over
            Select Case IsDirty
                Case False
                    ' A clean record keeps the button's default caption. A dirty one shows
                    ' "&Cancel", where C is the access key, which matches the Alt+C shortcut.
                    .MainCancelButton.ResetCaption()
                Case Else
                    .MainCancelButton.Caption = "&Cancel"
            End Select
            ' Cancel's modal permission is Active whatever the dirty or valid state.
            .MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Active  '<< Cancel only refreshes in case 1

            ' Delete is offered only when the record already has an ID, so a record not yet saved
            ' cannot be deleted.
            Select Case .QualityDescID.HasValue
                Case True
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Active
                Case False
                    .MainDeleteButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.None
            End Select
        End With
    End Sub
    ''' <summary>
    ''' Only Nothing is rejected for the text boxes, so any non-Nothing value passes whatever its
    ''' content. The combo boxes need a SelectedValue that has a value. The first missing field
    ''' returns False.
    ''' </summary>
    Public Function Main_IsValid() As Boolean
        With _cfg.Fields
            If .CommsQualityDescTextBox.Value Is Nothing Then Return False
            If Not .JobTitleGroupIDComboBox.SelectedValue.HasValue Then Return False
            If .PaperQualityDescTextBox.Value Is Nothing Then Return False
            If Not .TeamRoleIDComboBox.SelectedValue.HasValue Then Return False
            If .WorkQualityDescTextBox.Value Is Nothing Then Return False
            Return True
        End With
    End Function

    '-----------------SPECIFIC BUSINESS LOGIC----------------------------


    Protected Function GetState() As State
        ' New and Edit are always opposite, since both come from the single QualityDescID.HasValue
        ' test.
        With _cfg.Fields
            Dim bNew As Boolean = Not .QualityDescID.HasValue
            Dim bEdit As Boolean = .QualityDescID.HasValue

            Return New State(bNew, bEdit)

        End With
    End Function

    Public Sub RefreshState()
        Try
            With _cfg.Fields
                ' The state is captured before the resets, so the edit rules below use the current
                ' ID.
                _currentState = GetState()

                ' Initialise
                '============
                .MainSaveButton.ControlPermissions.ResetState()
                ' Delete's state permission is reset and applied here, but its availability is set
                ' by Main_RefreshControlPermissions.
                .MainDeleteButton.ControlPermissions.ResetState()
                .JobTitleGroupIDComboBox.ControlPermissions.ResetState()
                .TeamRoleIDComboBox.ControlPermissions.ResetState()
                .CommsQualityDescTextBox.ControlPermissions.ResetState()
                .PaperQualityDescTextBox.ControlPermissions.ResetState()
                .WorkQualityDescTextBox.ControlPermissions.ResetState()

                ' New
                '====
                '  This section is intentionally redundent

                ' Edit
                '=====
                If _currentState.Edit Then .JobTitleGroupIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                ' When editing an existing record, both combo boxes are disabled so its job title
                ' group and team role cannot change; the text boxes stay editable.
                If _currentState.Edit Then .TeamRoleIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
                ' Do not disable the main textbox when editing

                ' Apply !!Do not change - Needed to initialise control for change event!!
                '==================================================
                .JobTitleGroupIDComboBox.ControlPermissions.ApplyPermissionType()
                ' Apply runs only after the state permissions are set, so each control takes on
                ' its new-or-edit permission.
                .TeamRoleIDComboBox.ControlPermissions.ApplyPermissionType()
                .CommsQualityDescTextBox.ControlPermissions.ApplyPermissionType()
                .PaperQualityDescTextBox.ControlPermissions.ApplyPermissionType()
                .WorkQualityDescTextBox.ControlPermissions.ApplyPermissionType()

                ' Closing buttons
                '================
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
                .MainDeleteButton.ControlPermissions.ApplyPermissionType()

            End With

        Catch ex As ScreenDataException
            _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Exit Sub
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
            Exit Sub
        Finally
            If _cfg.IsAbortAndClose Then
                My.Forms.MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

    '#### BEGIN SCREEN SPECIFIC BEHAVIOUR ####
    Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim blnCloseDialog As Boolean = True
        With _cfg.Fields
            ' The click is ignored unless Save's current permission is Active, which guards both
            ' the button and the Alt+S path.
            If .MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Active Then
                ' If PreSave returns False, nothing is saved and the dialog stays as it is.
                If _cfg.DataBinder.Main_PreSave() Then
                    Dim success As Boolean = _cfg.DataBinder.Main_Save()
                    If success And blnCloseDialog Then
                        If _cfg.IsCloseOnSave Then
                            ' Setting DialogResult on the modal dialog closes it with OK.
                            _cfg.DialogForm.DialogResult = DialogResult.OK
                        Else
                            If Not _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False
                                ' Carrying the saved ID into the spawn parameters before
                                ' refreshing makes a newly created record reload as an existing
                                ' one, which puts it in the edit state.
                                _cfg.SpawnParameters.QualityDescID = .QualityDescID
                                _cfg.Refresh()
                            End If
                        End If
                    End If
                    ' With reset-on-save, the dialog is re-initialised without carrying the ID. If
                    ' close-on-save is also set, this refresh runs as well as the OK result.
                    If success And blnCloseDialog Then
                        If _cfg.IsResetOnSave Then
                            _cfg.IsInitialised = False
                            _cfg.Refresh()
                        End If
                    End If
                End If
            End If
        End With
    End Sub

    Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            ' Closes without a dirty check, so unsaved edits are discarded.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            _cfg.DialogForm.Close()
        End With
    End Sub

    Public Sub DeleteButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        With _cfg.Fields
            ' Delete runs only if the user confirms with Yes. The dialog closes with OK only when
            ' Delete returns True; otherwise it stays open.
            If MessageBoxHelper.ShowYesNo("Are you sure you want to delete this record and all associated data?", False) = DialogResult.Yes Then
                If _cfg.DataBinder.Delete() Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                End If
            End If
        End With
    End Sub

End Class
End Namespace
