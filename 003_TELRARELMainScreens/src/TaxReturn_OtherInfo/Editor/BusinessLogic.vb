' Drives a dialog editor for a tax return's other-info answers: keyboard shortcuts, change
' handlers for two yes/no combos and a text box, control permissions, and save or cancel. Edits
' mark the shared DataBinder dirty, and then Main_RefreshControlPermissions decides whether Save
' is writable. RefreshState builds a State snapshot from the fields and turns its flags into
' read-only permissions. Handlers send any exception to _cfg.SetAbortAndClose, and their Finally
' block calls MainForm.ScreenCriticalError once the abort flag is set.
Imports RalnoRo.Reporting
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Models

Imports TELRAREL.Common.Constants
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Models
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.DAL.RetrievalTemplates

Namespace TaxReturn_OtherInfo.Editor
''' <summary>
''' Holds no data of its own besides the last State and a dirty flag; fields, binder, dialog and
''' refresh all come through the configuration object.
''' </summary>
Public Class BusinessLogic
    Private ReadOnly _cfg As Configuration
    ''' <summary>
    ''' Stays Nothing until RefreshState first runs, which writes it through its backing field
    ''' _currentState.
    ''' </summary>
    Friend ReadOnly Property CurrentState As State

#Region "Initialise"
    Public Sub New(config As Configuration)
        _cfg = config
    End Sub
#End Region

    ''' <summary>
    ''' F7 and F8 move focus, F11 and F12 only highlight the buttons, and Alt+S or Alt+C run the
    ''' button handlers directly.
    ''' </summary>
    Public Sub KeyDown(e As KeyEventArgs)
        Try
            Dim cfg = _cfg

            If e.KeyCode = Keys.F7 Then
                'Tab Forward - to disable this shortcut when required a control should have TabStop = False
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

            ElseIf e.KeyCode = Keys.F8 Then
                'Tab Backwards - to disable this shortcut when required a control should have TabStop = False
                _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

            ElseIf e.KeyCode = Keys.F12 Then
                _cfg.Fields.MainSaveButton.Highlight()

            ElseIf e.Alt And e.KeyCode = Keys.S Then
                ' Checking the current permission keeps the shortcut from saving while the Save
                ' button is not writable; selecting the button first moves focus off the control
                ' being edited.
                If cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Writable Then
                    cfg.Fields.MainSaveButton.Select()
                    ' Sender and event args are passed as Nothing because the handler does not
                    ' read them.
                    cfg.BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                End If
            ElseIf e.KeyCode = Keys.F11 Then
                _cfg.Fields.MainCancelButton.Highlight()

            ElseIf e.Alt And e.KeyCode = Keys.C Then
                If cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Writable Then
                    cfg.Fields.MainCancelButton.Select()
                    cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
                End If
            End If
        Catch exSD As ScreenDataException
            ' The screen-specific exception carries its parameter text and user message through to
            ' the abort.
            _cfg.SetAbortAndClose(exSD, exSD.Message, exSD.ParameterText, exSD.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            ' Runs after either catch, so the critical-error screen appears only when an abort was
            ' actually recorded.
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#Region "Control Events"
    Public Sub OtherFileYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            Dim fields = _cfg.Fields

            ' Any edit marks the binder dirty, which is what makes Save writable in the permission
            ' refresh that follows.
            _cfg.DataBinder.IsDirty = True

            Main_RefreshControlPermissions(UserInteractionType.GridInput, Nothing)

        Catch exSD As ScreenDataException
            _cfg.SetAbortAndClose(exSD, exSD.Message, exSD.ParameterText, exSD.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    Public Sub OtherInfoTextTextBox_TextChanged(sender As Object, e As EventArgs)
        Try
            Dim fields = _cfg.Fields

            _cfg.DataBinder.IsDirty = True

            Main_RefreshControlPermissions(UserInteractionType.GridInput, Nothing)

        Catch exSD As ScreenDataException
            _cfg.SetAbortAndClose(exSD, exSD.Message, exSD.ParameterText, exSD.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
    Public Sub OtherInfoYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
        Try
            With _cfg.Fields
                ' Both tests together clear the text on every selection change, whatever value was
                ' picked.
                If Not .OtherInfoYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .OtherInfoTextTextBox.Value = Nothing
                End If

                If .OtherInfoYNAnswerIDComboBox.SelectedValue.HasValue Then
                    .OtherInfoTextTextBox.Value = Nothing
                End If

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.GridInput, Nothing)
                ' Needed here because the text box's read-only rule depends on whether this
                ' combo's answer is yes.
                RefreshState()
            End With

        Catch exSD As ScreenDataException
            _cfg.SetAbortAndClose(exSD, exSD.Message, exSD.ParameterText, exSD.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub
#End Region


#Region "Task Implementations"
    ''' <summary>
    ''' Mirrors the binder's dirty flag as of the last permission refresh.
    ''' </summary>
    Private _isDirty As Boolean
    ''' <summary>
    ''' Sets only modal permissions for Save and Cancel, keeping them apart from the state
    ''' permissions set in RefreshState. For example, if the binder is dirty, Save becomes Writable
    ''' and Cancel reads "&amp;Cancel". If it is clean, Save becomes NotPermitted and Cancel's
    ''' caption is reset.
    ''' </summary>
    Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
        Dim fields = _cfg.Fields

        Dim isGridDirty = _cfg.DataBinder.IsDirty
        Dim isGridValid = True

        'Check for changes on grid
        If isGridDirty <> _isDirty Then _isDirty = isGridDirty

        If (isGridDirty AndAlso isGridValid) Then
            fields.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Writable

        Else
            fields.MainSaveButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.NotPermitted
        End If

        If isGridDirty = False Then
            fields.MainCancelButton.ResetCaption()
        Else
            ' The ampersand makes C the mnemonic, matching the Alt+C shortcut.
            fields.MainCancelButton.Caption = "&Cancel"
        End If

        'Always Allow Cancel Button
        fields.MainCancelButton.ControlPermissions.ModalPermissionType = RalnoRo.WinForms.Security.PermissionType.Writable
    End Sub
#End Region

#Region "State"
    ''' <summary>
    ''' The fourth argument is True when no answer is selected or the selected row's ISYES value is
    ''' not True. OrElse stops SelectedDataRow from being read when nothing is selected.
    ''' </summary>
    Protected Function GetState() As State
        Dim fields = _cfg.Fields

        Return New State(Not fields.TaxReturnID.HasValue, fields.TaxReturnID.HasValue, GeneralHelpers.ExactMatch(fields.IsNotValidNationality, True), _
            Not fields.OtherInfoYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(fields.OtherInfoYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True), GeneralHelpers.ExactMatch(fields.TaxReturnStatusID_IsFinal, True), GeneralHelpers.ExactMatch(fields.VersionNo, 1))
    End Function

    Public Sub RefreshState()
        Try
            Dim fields = _cfg.Fields

            ' All four controls are reset before any rule runs, so a read-only state from an
            ' earlier snapshot does not linger after its condition clears.
            _currentState = GetState()

            fields.MainSaveButton.ControlPermissions.ResetState()
            fields.OtherFileYNAnswerIDComboBox.ControlPermissions.ResetState()
            fields.OtherInfoTextTextBox.ControlPermissions.ResetState()
            fields.OtherInfoYNAnswerIDComboBox.ControlPermissions.ResetState()

            ' Each rule can only set ReadOnly, so several true flags give the same result and the
            ' order of these lines does not matter. For example, a return with VersionNo 1 locks
            ' only the other-file combo.
            If _currentState.IsNotValidNationality Then fields.OtherFileYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
            If _currentState.TaxReturnStatusID_IsFinal Then fields.OtherFileYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
            If _currentState.VersionNoEquals1 Then fields.OtherFileYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]

            If _currentState.IsNotValidNationality Then fields.OtherInfoTextTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
            If _currentState.OtherInfoYNAnswerID_IsNotYes Then fields.OtherInfoTextTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
            If _currentState.TaxReturnStatusID_IsFinal Then fields.OtherInfoTextTextBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]

            If _currentState.IsNotValidNationality Then fields.OtherInfoYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
            If _currentState.TaxReturnStatusID_IsFinal Then fields.OtherInfoYNAnswerIDComboBox.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]

            If _currentState.IsNotValidNationality Then fields.MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]
            If _currentState.TaxReturnStatusID_IsFinal Then fields.MainSaveButton.ControlPermissions.StatePermissionType = RalnoRo.WinForms.Security.PermissionType.[ReadOnly]

            ' Applied once, after every rule has set its state permission.
            fields.OtherFileYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            fields.OtherInfoTextTextBox.ControlPermissions.ApplyPermissionType()
            fields.OtherInfoYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
            fields.MainSaveButton.ControlPermissions.ApplyPermissionType()


        Catch exSD As ScreenDataException
            _cfg.SetAbortAndClose(exSD, exSD.Message, exSD.ParameterText, exSD.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
    End Sub

#End Region

#Region "Save"
    ''' <summary>
    ''' AndAlso makes sure Main_PreSave runs only when Save is writable, and a False result from it
    ''' cancels the save. After a successful save, a close-on-save dialog returns OK. Otherwise the
    ''' screen reinitialises, reloading by TaxReturnID unless reset-on-save is set.
    ''' </summary>
    Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
        Dim canContinue As Boolean = True
        Dim fields = _cfg.Fields

        If fields.MainSaveButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Writable AndAlso _cfg.DataBinder.Main_PreSave() Then
            Dim saved = _cfg.DataBinder.Main_Save()

            'Save and Continue
            If saved And canContinue Then

                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                Else
                    If Not _cfg.IsResetOnSave Then
                        ' Clearing IsInitialised before Refresh makes the refresh rebuild the
                        ' screen rather than keep its current state.
                        _cfg.IsInitialised = False
                        ' Copies the id from the fields so the refresh reloads the record that was
                        ' just saved, including one that had no id before.
                        _cfg.SpawnParameters.TaxReturnID = fields.TaxReturnID
                        _cfg.Refresh()
                    End If
                End If
            End If

            'Simple Save Button - no Saved and Continue
            If saved And canContinue AndAlso _cfg.IsResetOnSave Then
                ' Reset-on-save refreshes without setting the spawn parameters' id.
                _cfg.IsInitialised = False
                _cfg.Refresh()
            End If
        End If
    End Sub

#End Region

#Region "Cancel"
    Public Sub CancelButton_Click(sender As Object, e As EventArgs)
        Dim fields = _cfg.Fields

        ' Closes with a Cancel result whether or not there are unsaved changes; the handler does
        ' not check the dirty flag.
        _cfg.DialogForm.DialogResult = DialogResult.Cancel
        _cfg.DialogForm.Close()
    End Sub
#End Region


End Class
End Namespace
