' Runs the behaviour of the IRS Consent 2 editor dialog: keyboard shortcuts, change tracking,
' which controls are editable, and save and cancel. Control edits mark the shared DataBinder dirty
' and recompute the Save and Cancel button permissions. RefreshState derives a State snapshot from
' the loaded record and makes the editable controls read-only for final or low-version returns.
' All state is reached through the Configuration passed to the constructor, which also owns the
' DataBinder, Fields and the dialog form. Exceptions in handlers flag the screen for abort, and
' the Finally block reports the critical error.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.ControlDefinitions
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Controllers
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_IRSConsent2.Editor

    Public Class BusinessLogic
        Private ReadOnly _cfg As TELRAREL.Main.Screens.TaxReturn_IRSConsent2.Editor.Configuration
        ''' <summary>
        ''' Set only by RefreshState; in VB the backing field of this auto-property is
        ''' _CurrentState, which the lower-case _currentState there refers to because names are
        ''' case-insensitive.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State

        Public Sub New(ByVal config As TELRAREL.Main.Screens.TaxReturn_IRSConsent2.Editor.Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' F7 and F8 move focus backward and forward through the dialog. F12 and F11 only highlight
        ''' Save and Cancel. Alt+S and Alt+C run the same code as clicking those buttons.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            Try
            With _cfg
                If e.KeyCode = Keys.F7 Then
                    .SelectNextControl(CType(.Screen.ActiveControl, Control), False)

                ElseIf e.KeyCode = Keys.F8 Then
                    .SelectNextControl(CType(.Screen.ActiveControl, Control), True)

                ElseIf e.KeyCode = Keys.F12 Then
                     .Fields.MainSaveButton.Highlight()

                ElseIf e.Alt And e.KeyCode = Keys.S Then
                    ' Mirrors the permission check inside MainSaveButton_Click, so a read-only or
                    ' disabled Save button cannot be bypassed from the keyboard.
                    If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Modify Then
                        .Fields.MainSaveButton.Select()
                        .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                    End If

                ElseIf e.KeyCode = Keys.F11 Then
                     .Fields.MainCancelButton.Highlight()

                ElseIf e.Alt And e.KeyCode = Keys.C Then
                    If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Modify Then
                        .Fields.MainCancelButton.Select()
                        .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                    End If

                End If

            End With

            Catch s As ScreenDataException
                _cfg.SetAbortAndClose(s, s.Message, s.ParameterText, s.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Any edit marks the data dirty, which turns on Save and renames Cancel on the next
        ''' permission refresh. The two handlers below follow the same pattern.
        ''' </summary>
        Public Sub IRSConsent2FirstNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Changed)
            End With
        Catch ds As ScreenDataException
            _cfg.SetAbortAndClose(ds, ds.Message, ds.ParameterText, ds.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
        End Sub

        Public Sub IRSConsent2LastNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Changed)
            End With
        Catch ds As ScreenDataException
            _cfg.SetAbortAndClose(ds, ds.Message, ds.ParameterText, ds.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
        End Sub

        Public Sub IRSConsent2YNAnswerIDComboBox_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            With _cfg.Fields
                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Changed)
            End With
        Catch ds As ScreenDataException
            _cfg.SetAbortAndClose(ds, ds.Message, ds.ParameterText, ds.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
        End Sub

        ''' <summary>
        ''' Sets only the modal layer of the Save and Cancel permissions. Save becomes Modify only
        ''' while the data is dirty (isValid is fixed at True), and Cancel always stays Modify.
        ''' Nothing is applied here; the change takes effect when ApplyPermissionType runs, for
        ''' example from RefreshState.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional ByVal gridName As String = Nothing)
            With _cfg.Fields
                ' Static keeps this value between calls for this instance of the class.
                Static isDirty_LastValue As Boolean
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty

                Dim isValid As Boolean = True
                If Not isDirty = isDirty_LastValue Then
                    isDirty_LastValue = isDirty
                End If

                If isDirty AndAlso isValid Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.NoAccess
                End If

                ' A clean screen restores the button's default caption. A dirty one shows
                ' "&Cancel", with C as the mnemonic, matching the Alt+C shortcut in KeyDown.
                If Not isDirty Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Modify
            End With
        End Sub

        ''' <summary>
        ''' Flags, in order: new record (no TaxReturnID), existing record, status marked final, and
        ''' VersionNo below 3.
        ''' </summary>
        Protected Function GetState() As State
            With _cfg.Fields
                Return New State(
                    Not .TaxReturnID.HasValue,
                    .TaxReturnID.HasValue,
                    GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True),
                    GeneralHelpers.LessThan(.VersionNo, 3)
                )
            End With
        End Function

        ''' <summary>
        ''' Recomputes CurrentState, then rebuilds the state permission layer of the three editable
        ''' controls and Save from scratch.
        ''' </summary>
        Public Sub RefreshState()
        Try
            With _cfg.Fields
                _currentState = GetState()

                ' Resetting first clears ReadOnly left over from an earlier refresh, so a record
                ' that stops being final or low-version becomes editable again.
                .MainSaveButton.ControlPermissions.ResetState()
                .IRSConsent2FirstNameTextBox.ControlPermissions.ResetState()
                .IRSConsent2LastNameTextBox.ControlPermissions.ResetState()
                .IRSConsent2YNAnswerIDComboBox.ControlPermissions.ResetState()

                ' Either condition alone makes the control read-only. For example, a non-final
                ' return with VersionNo 2 is still locked because 2 < 3.
                If CurrentState.TaxReturnStatusID_IsFinal Then
                    .IRSConsent2FirstNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If CurrentState.VersionNo_LessThan3 Then
                    .IRSConsent2FirstNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If

                If CurrentState.TaxReturnStatusID_IsFinal Then
                    .IRSConsent2LastNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If CurrentState.VersionNo_LessThan3 Then
                    .IRSConsent2LastNameTextBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If

                If CurrentState.TaxReturnStatusID_IsFinal Then
                    .IRSConsent2YNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If CurrentState.VersionNo_LessThan3 Then
                    .IRSConsent2YNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If

                If CurrentState.TaxReturnStatusID_IsFinal Then
                    .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If
                If CurrentState.VersionNo_LessThan3 Then
                    .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.ReadOnly
                End If

                ' Applying last combines the state layer set above with the modal layer from
                ' Main_RefreshControlPermissions, so the order in which Configuration.Refresh
                ' calls the two methods matters.
                .IRSConsent2FirstNameTextBox.ControlPermissions.ApplyPermissionType()
                .IRSConsent2LastNameTextBox.ControlPermissions.ApplyPermissionType()
                .IRSConsent2YNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                .MainSaveButton.ControlPermissions.ApplyPermissionType()
            End With
        Catch ds As ScreenDataException
            _cfg.SetAbortAndClose(ds, ds.Message, ds.ParameterText, ds.UserErrorMessage)
        Catch ex As Exception
            _cfg.SetAbortAndClose(ex)
        Finally
            If _cfg.IsAbortAndClose Then
                MainForm.ScreenCriticalError(_cfg)
            End If
        End Try
        End Sub

        ''' <summary>
        ''' Runs only when Save currently has Modify permission. Main_PreSave must return True
        ''' before Main_Save is attempted. What happens after a successful save depends on the
        ''' IsCloseOnSave and IsResetOnSave flags.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim IS_SAVE_SUCCESSFUL As Boolean = True

            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Modify Then
                    If _cfg.DataBinder.Main_PreSave() Then
                        Dim isSaveSuccessful As Boolean = _cfg.DataBinder.Main_Save()
                        ' IS_SAVE_SUCCESSFUL is never changed, so this depends only on Main_Save's
                        ' result.
                        If isSaveSuccessful And IS_SAVE_SUCCESSFUL Then

                            ' With the defaults (close True, reset False), a successful save sets
                            ' DialogResult OK, which closes a modal WinForms dialog.
                            If _cfg.IsCloseOnSave Then
                                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.OK
                            Else
                                ' Stay-open mode: the saved TaxReturnID goes into SpawnParameters
                                ' and IsInitialised is cleared, so Refresh reloads the controls
                                ' for that record.
                                If Not _cfg.IsResetOnSave Then
                                    _cfg.IsInitialised = False
                                    _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                                    _cfg.Refresh()
                                End If
                            End If

                        End If

                        ' Reset mode reloads through Refresh without carrying the TaxReturnID
                        ' forward. If IsCloseOnSave is also true, this runs after DialogResult has
                        ' already been set.
                        If isSaveSuccessful And IS_SAVE_SUCCESSFUL Then
                            If _cfg.IsResetOnSave Then
                                _cfg.IsInitialised = False
                                _cfg.Refresh()
                            End If
                        End If

                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Closes with DialogResult Cancel without checking IsDirty, so unsaved edits are dropped
        ''' without a prompt.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
            With _cfg.Fields
                _cfg.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

    End Class

End Namespace
