' Drives the life-insurance section of a tax-return editor dialog: keyboard shortcuts, change
' handlers for three linked fields, permission refreshes, and save and cancel. Edits mark the
' shared data binder dirty and then call Main_RefreshControlPermissions, which enables Save only
' while there are unsaved changes. Selection changes also call RefreshState, which rebuilds a
' State snapshot from the fields and hides controls from it. The fields cascade: the yes/no answer
' governs the type combo, and the type governs the notes box. Every handler routes exceptions into
' the configuration's abort flag, and any set flag leads to the critical-error screen.
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_LifeInsurance.Editor
    Public Class BusinessLogic
        ''' <summary>
        ''' Shared screen configuration that gives access to the fields, data binder, dialog form
        ''' and abort flags used by every method here.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Auto-implemented read-only property, so RefreshState assigns it through its backing
        ''' field _currentState; it holds the snapshot from the most recent refresh.
        ''' </summary>
        Friend ReadOnly Property CurrentState As State

        Sub New(config As Configuration)
            _cfg = config
        End Sub

#Region " Frame Constructor & KeyDown Events "

        ''' <summary>
        ''' Handles the editor's function-key and Alt shortcuts; keys not listed are ignored.
        ''' </summary>
        Public Sub KeyDown(e As System.Windows.Forms.KeyEventArgs)
            Try

                With _cfg

                    ' F7 and F8 move focus from the active control, passing False and True
                    ' respectively as the direction flag.
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        ' The shortcut only acts while the button would be clickable; focus is
                        ' moved to the button before the click handler runs.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Execute Then
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Execute Then
                            .Fields.MainCancelButton.Select()
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                    End If

                End With

            Catch ex As Common.Structures.ScreenDataException
                ' Screen data errors carry their own parameter text and user message, while any
                ' other exception is recorded with the exception alone.
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' Runs on every exit path, so an abort flag that is already set also brings up the
                ' critical-error screen.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' Any typing in the notes marks the record dirty so that Save becomes available.
        ''' </summary>
        Public Sub LifeInsuranceNotesTextBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Dim f As Fields = _cfg.Fields

                _cfg.DataBinder.IsDirty = True
                Main_RefreshControlPermissions(UserInteractionType.Other)
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' A type change clears the notes whether or not a type is now selected, then marks the
        ''' record dirty and re-evaluates which controls are visible.
        ''' </summary>
        Public Sub LifeInsuranceTypeIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    If Not .LifeInsuranceTypeIDComboBox.SelectedValue.HasValue Then
                        .LifeInsuranceNotesTextBox.Value = Nothing
                    End If

                    If .LifeInsuranceTypeIDComboBox.SelectedValue.HasValue Then
                        .LifeInsuranceNotesTextBox.Value = Nothing
                    End If

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Other)
                    RefreshState()

                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        ''' <summary>
        ''' Changing the yes/no answer clears the type selection. That assignment can raise the type
        ''' combo's own handler, which in turn clears the notes.
        ''' </summary>
        Public Sub LifeInsuranceYNAnswerIDComboBox_SelectedValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                With _cfg.Fields

                    If Not .LifeInsuranceYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .LifeInsuranceTypeIDComboBox.SelectedValue = Nothing
                    End If

                    If .LifeInsuranceYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .LifeInsuranceTypeIDComboBox.SelectedValue = Nothing
                    End If

                    _cfg.DataBinder.IsDirty = True
                    Main_RefreshControlPermissions(UserInteractionType.Other)
                    RefreshState()

                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#Region " Life Cycle / Data Events "

#Region " Refresh Control Permissions "

        ''' <summary>
        ''' Sets the modal permissions that depend on unsaved changes. For example, with IsDirty
        ''' True, Save becomes Execute and Cancel is captioned "&amp;Cancel". With IsDirty False,
        ''' Save is Disabled and Cancel keeps its default caption.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(ByVal userInteractionType As UserInteractionType, Optional gridName As String = Nothing)
            With _cfg.Fields

                Dim bIsDirty = _cfg.DataBinder.IsDirty
                Dim isMainTabSelected As Boolean

                isMainTabSelected = True

                Static bIsDirtyPrevious As Boolean
                If bIsDirty <> bIsDirtyPrevious Then
                    bIsDirtyPrevious = bIsDirty
                End If

                If bIsDirty AndAlso isMainTabSelected Then .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Execute Else .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
                If bIsDirty AndAlso isMainTabSelected Then .MainCancelButton.Caption = "&Cancel" Else .MainCancelButton.ResetCaption()

                ' Cancel stays executable whether or not there are changes, so the dialog can
                ' always be left.
                .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Execute

            End With
        End Sub

#End Region

#Region " Refresh State "

        ''' <summary>
        ''' Builds the State positionally, so the argument order must match the State constructor.
        ''' </summary>
        Protected Function GetState() As State
            Dim f As Fields = _cfg.Fields

            ' The first two flags are no tax return ID and has a tax return ID. Each type or
            ' answer flag is true when nothing is selected or when the selected row's ISWHOLELIFE
            ' or ISYES column is not exactly True. So an empty answer combo counts as not Yes and
            ' hides the type combo.
            Return New State(
                        Not f.TaxReturnID.HasValue,
                        f.TaxReturnID.HasValue,
                        Common.Helpers.GeneralHelpers.ExactMatch(f.IsNotValidNationality, True),
                        Not f.LifeInsuranceTypeIDComboBox.SelectedValue.HasValue OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(f.LifeInsuranceTypeIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.LifeInsuranceType.Fields.ISWHOLELIFE), True),
                        Not f.LifeInsuranceYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not Common.Helpers.GeneralHelpers.ExactMatch(f.LifeInsuranceYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISYES), True),
                        Common.Helpers.GeneralHelpers.ExactMatch(f.TaxReturnStatusID_IsFinal, True),
                        Common.Helpers.GeneralHelpers.GreaterThan(f.VersionNo, 1))
        End Function

        ''' <summary>
        ''' Recomputes the state and rebuilds the state-driven visibility of the four controls. The
        ''' rules for each control are ORed: any matching condition hides it.
        ''' </summary>
        Public Sub RefreshState()
            Try
                With _cfg.Fields

                    _currentState = GetState()

                    ' Clears earlier state permissions first, so a control hidden by a condition
                    ' that no longer holds becomes visible again.
                    .MainSaveButton.ControlPermissions.ResetState()

                    .LifeInsuranceNotesTextBox.ControlPermissions.ResetState()
                    .LifeInsuranceTypeIDComboBox.ControlPermissions.ResetState()
                    .LifeInsuranceYNAnswerIDComboBox.ControlPermissions.ResetState()

                    ' The notes are hidden for an invalid nationality, a type that is not whole
                    ' life, a final return, or a version above 1.
                    If CurrentState.IsNotValidNationality Then .LifeInsuranceNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If CurrentState.LifeInsuranceTypeID_IsNotWholeLife Then .LifeInsuranceNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If CurrentState.TaxReturnStatusID_IsFinal Then .LifeInsuranceNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If CurrentState.VersionNo_GreaterThan1 Then .LifeInsuranceNotesTextBox.ControlPermissions.StatePermissionType = PermissionType.Hidden


                    ' The type combo follows the answer, so it is shown only when Yes is selected
                    ' and none of the shared hiding conditions apply.
                    If CurrentState.IsNotValidNationality Then .LifeInsuranceTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If CurrentState.LifeInsuranceYNAnswerID_IsNotYes Then .LifeInsuranceTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If CurrentState.TaxReturnStatusID_IsFinal Then .LifeInsuranceTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If CurrentState.VersionNo_GreaterThan1 Then .LifeInsuranceTypeIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    If CurrentState.IsNotValidNationality Then .LifeInsuranceYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If CurrentState.TaxReturnStatusID_IsFinal Then .LifeInsuranceYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If CurrentState.VersionNo_GreaterThan1 Then .LifeInsuranceYNAnswerIDComboBox.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    If CurrentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If CurrentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hidden
                    If CurrentState.VersionNo_GreaterThan1 Then .MainSaveButton.ControlPermissions.StatePermissionType = PermissionType.Hidden

                    ' Permissions take effect only here, after all conditions have been set.
                    .LifeInsuranceNotesTextBox.ControlPermissions.ApplyPermissionType()
                    .LifeInsuranceTypeIDComboBox.ControlPermissions.ApplyPermissionType()
                    .LifeInsuranceYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With
            Catch ex As Common.Structures.ScreenDataException
                _cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region


#End Region

        ''' <summary>
        ''' Saves only when Save is executable and pre-save validation passes. What follows a
        ''' successful save depends on the close-on-save and reset-on-save settings.
        ''' </summary>
        Public Sub MainSaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            Const convertValueTypesToNullIfEquatingToZero As Boolean = True
            With _cfg.Fields
                If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Execute Then
                    If _cfg.DataBinder.Main_PreSave() Then
                        Dim success = _cfg.DataBinder.Main_Save()
                        If success And convertValueTypesToNullIfEquatingToZero Then
                            If _cfg.IsCloseOnSave Then
                                ' Setting DialogResult on a form shown modally closes it with OK.
                                _cfg.DialogForm.DialogResult = DialogResult.OK
                            Else
                                If Not _cfg.IsResetOnSave Then
                                    ' Marks the screen uninitialised and passes the current tax
                                    ' return ID into the spawn parameters, so the refresh reloads
                                    ' the same return.
                                    _cfg.IsInitialised = False
                                    _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                                    _cfg.Refresh()
                                End If
                            End If
                        End If

                        If success And convertValueTypesToNullIfEquatingToZero Then
                            ' Reset-on-save refreshes without passing the ID. When close-on-save
                            ' is also set, this refresh still runs after DialogResult has been set
                            ' to OK.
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
        ''' Closes the dialog with Cancel, without any dirty check or prompt.
        ''' </summary>
        Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)
            With _cfg.Fields
                ' DialogResult is set before Close so that the caller sees Cancel as the outcome.
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With
        End Sub

    End Class
End Namespace
