' Drives the SIPP tax-return editor through the shared Configuration: keyboard shortcuts, field
' change handlers, control permissions, state-based locking, and save and cancel. The change
' handlers mark the data binder dirty and then call Main_RefreshControlPermissions, which sets the
' save button's modal permission and the cancel caption from the dirty flag. The answer handler
' also calls RefreshState, which builds a State snapshot from the fields and makes controls
' read-only where that state requires it. Save runs the binder's PreSave and Save, then either
' closes the dialog or reinitialises and refreshes through the configuration. Each entry point
' with a try block sends failures to SetAbortAndClose and escalates to the main form when the
' abort flag is set.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers.GeneralHelpers

Namespace TaxReturn_SIPP.Editor

    Public Class BusinessLogic

#Region "Constructor"

        ''' <summary>
        ''' Shared configuration that gives access to the fields, data binder, dialog form and spawn
        ''' parameters; every method here works through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Replaced on each RefreshState call; CurrentState exposes the latest snapshot to other
        ''' classes in the assembly.
        ''' </summary>
        Private _currentState As State

        Friend ReadOnly Property CurrentState() As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub

#End Region

#Region "Keydown"

        ''' <summary>
        ''' F7 and F8 move focus backward and forward through tab stops, and F12 and F11 only
        ''' highlight the save and cancel buttons. Alt+S and Alt+C select and run those buttons, but
        ''' only when the button's current permission is ReadWrite.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            Try
                With _cfg
                    If e.KeyCode = Keys.F7 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)

                    ElseIf e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)

                    ElseIf e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.S Then
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadWrite Then
                            ' Focus moves to the save button before its handler runs;
                            ' MainSaveButton_Click checks the permission again itself.
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If

                    ElseIf e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()

                    ElseIf e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadWrite Then
                            .Fields.MainCancelButton.Select()
                            ' Cancel closes the dialog with a Cancel result whether or not the
                            ' data is dirty.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If

                    End If
                End With

            Catch se As ScreenDataException
                ' A ScreenDataException carries extra parameter text and a user-facing message, so
                ' all of it is passed on; any other exception is passed alone.
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                ' This runs after either catch or after a clean pass, and escalates to the main
                ' form's critical error handling whenever the abort flag is set at this point.
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region "Events"

        ''' <summary>
        ''' An edit to the notes marks the binder dirty, which enables save and changes the cancel
        ''' caption through the permission refresh. RefreshState isn't called because the notes are
        ''' not read by GetState.
        ''' </summary>
        Public Sub SIPPNotesTextBox_TextChanged(sender As System.Object, e As EventArgs)

            Try
                With _cfg.Fields
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.Undefined)

                End With

            Catch se As ScreenDataException
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

        Public Sub SIPPYNAnswerIDComboBox_SelectedValueChanged(sender As System.Object, e As EventArgs)

            Try
                With _cfg.Fields

                    If Not .SIPPYNAnswerIDComboBox.SelectedValue.HasValue Then .SIPPNotesTextBox.Value = Nothing

                    If .SIPPYNAnswerIDComboBox.SelectedValue.HasValue Then .SIPPNotesTextBox.Value = Nothing

                    ' Unlike the notes handler, this one also calls RefreshState, because the
                    ' yes/no answer is part of the State and a non-yes answer makes the notes
                    ' read-only.
                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.Undefined)
                    RefreshState()

                End With

            Catch se As ScreenDataException
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try

        End Sub

#End Region

#Region "Security"

        ''' <summary>
        ''' Holds the dirty flag seen on the last permission refresh.
        ''' </summary>
        Private PreviousIsDirtyValue As Boolean

        ''' <summary>
        ''' Save gets ReadWrite as its modal permission only when the binder is dirty, and
        ''' AccessDenied otherwise. Cancel is always ReadWrite: its caption is reset when the data
        ''' is clean and set to "&amp;Cancel" when it is dirty.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType,
                                                  Optional gridName As String = Nothing)
            With _cfg.Fields

                'Get the current value once only.
                Dim currentIsDirtyValue As Boolean = _cfg.DataBinder.IsDirty

                'This boolean can be used to add additional checks that must happen for IsDirty to become true
                Dim isValidForIsDirty As Boolean = True

                'Only change a control permission if a change has actually occured
                If Not currentIsDirtyValue = PreviousIsDirtyValue Then
                    PreviousIsDirtyValue = currentIsDirtyValue
                End If

                'Set permissions.
                If currentIsDirtyValue AndAlso isValidForIsDirty Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadWrite
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.AccessDenied
                End If

                'Main cancel button can change caption and the permissions 
                If (Not currentIsDirtyValue) Then
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If

                .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.ReadWrite

            End With

        End Sub


#End Region


#Region "States"

        ''' <summary>
        ''' Builds a State from, in order: no TaxReturnID (new), has TaxReturnID, the nationality
        ''' flag, answer not yes, status final, and VersionNo above 1. OrElse stops before
        ''' SelectedDataRow is read when nothing is selected, so an empty combo counts as not yes. A
        ''' selected row whose ISYES field isn't exactly True also counts as not yes.
        ''' </summary>
        Protected Function GetState() As State

            With _cfg.Fields

                'Populate state parameters
                Return New State(Not .TaxReturnID.HasValue,
                                 .TaxReturnID.HasValue,
                                 ExactMatch(.IsNotValidNationality, True),
                                 Not .SIPPYNAnswerIDComboBox.SelectedValue.HasValue _
                                     OrElse Not ExactMatch(.SIPPYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(Common.DAL.Silos.YNAnswer.Fields.ISYES), True),
                                 ExactMatch(.TaxReturnStatusID_IsFinal, True),
                                 GreaterThan(.VersionNo, 1))

            End With
        End Function

        ''' <summary>
        ''' Recomputes the state, then layers state permissions onto the notes box, the answer combo
        ''' and the save button.
        ''' </summary>
        Public Sub RefreshState()

            Try
                With _cfg.Fields

                    'Get the current state of play
                    _currentState = GetState()

                    'Perform permissioning using the current state
                    .MainSaveButton.ControlPermissions.ResetState()
                    ' Resetting all three controls first means a condition that no longer holds
                    ' doesn't keep its ReadOnly from the previous refresh.
                    .SIPPNotesTextBox.ControlPermissions.ResetState()
                    .SIPPYNAnswerIDComboBox.ControlPermissions.ResetState()

                    ' Each condition can only lower a control to ReadOnly, and repeated hits set
                    ' the same value, so the order of these lines doesn't matter. Example: answer
                    ' Yes, status not final, VersionNo 1 and a valid nationality set nothing, so
                    ' the notes stay editable; choosing No then locks only the notes.
                    If _currentState.IsNotValidNationality Then .SIPPNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.[ReadOnly]
                    If _currentState.SIPPYNAnswerID_IsNotYes Then .SIPPNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.[ReadOnly]
                    If _currentState.TaxReturnStatusID_IsFinal Then .SIPPNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.[ReadOnly]

                    If _currentState.VersionNo_GreaterThan1 Then .SIPPNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.[ReadOnly]

                    ' The answer itself doesn't lock the combo or the save button, so the user can
                    ' change the answer back to Yes unless another lock applies.
                    If _currentState.IsNotValidNationality Then .SIPPYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.[ReadOnly]
                    If _currentState.TaxReturnStatusID_IsFinal Then .SIPPYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.[ReadOnly]
                    If _currentState.VersionNo_GreaterThan1 Then .SIPPYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.[ReadOnly]

                    If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.[ReadOnly]
                    If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.[ReadOnly]
                    If _currentState.VersionNo_GreaterThan1 Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.[ReadOnly]

                    'Apply permissions
                    .SIPPNotesTextBox.ControlPermissions.ApplyPermissionType()
                    ' None of these permissions take effect until ApplyPermissionType runs; the
                    ' labels are not touched here.
                    .SIPPYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch se As ScreenDataException
                _cfg.SetAbortAndClose(se, se.Message, se.ParameterText, se.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

#End Region

#Region "Save and Cancel"

        ''' <summary>
        ''' Saves only when the save button's current permission is ReadWrite and PreSave succeeds.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As System.Object, e As EventArgs)

            Dim shouldProcess As Boolean = True

            With _cfg.Fields

                If _cfg.Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.ReadWrite Then

                    If _cfg.DataBinder.Main_PreSave() Then

                        Dim saved As Boolean

                        saved = _cfg.DataBinder.Main_Save()

                        ' With the default IsCloseOnSave of True, a successful save closes the
                        ' dialog with OK. Otherwise the screen reloads and keeps the saved
                        ' TaxReturnID, unless IsResetOnSave is set.
                        If saved And shouldProcess Then
                            If _cfg.IsCloseOnSave Then
                                _cfg.DialogForm.DialogResult = DialogResult.OK
                            Else
                                If Not _cfg.IsResetOnSave Then
                                    ' Clearing IsInitialised makes Configuration.Refresh reload
                                    ' the controls from the binder instead of skipping that step.
                                    _cfg.IsInitialised = False
                                    _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                                    _cfg.Refresh()
                                End If
                            End If
                        End If

                        ' Reset-on-save refreshes without first copying the TaxReturnID into the
                        ' spawn parameters.
                        If saved And shouldProcess Then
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
        ''' The Cancel result is set before Close so the caller sees it; no dirty check is made.
        ''' </summary>
        Public Sub CancelButton_Click(sender As System.Object, e As EventArgs)

            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()

            End With

        End Sub

#End Region

    End Class

End Namespace
