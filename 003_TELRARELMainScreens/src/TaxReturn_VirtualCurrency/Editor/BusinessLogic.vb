' Drives the virtual currency editor dialog: it turns key presses and control changes into dirty
' marking, button permissions and visibility rules, and runs the save and cancel flow. All work
' goes through the shared configuration object, which holds the fields, the data binder and the
' dialog. Change handlers mark the data dirty, then refresh the Save and Cancel permissions, and
' where visibility depends on the new value they rebuild the state. RefreshState takes a State
' snapshot from GetState, resets each control's state permission, marks hidden controls and then
' applies the result. Most handlers route any exception to the configuration's abort flag and
' raise a critical screen error.
Imports RalnoRo.WinForms
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Silos
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Constants
Imports TELRAREL.Common.Helpers

Namespace TaxReturn_VirtualCurrency.Editor


    Public Class BusinessLogic

        Private ReadOnly _cfg As Configuration
        ''' <summary>
        ''' Last snapshot built by GetState; it is replaced on each RefreshState and holds all-False
        ''' defaults until the first one runs.
        ''' </summary>
        Private _currentState As State
        Friend ReadOnly Property CurrentState As State
            Get
                Return _currentState
            End Get
        End Property

        Public Sub New(config As Configuration)
            _cfg = config
        End Sub


        ''' <summary>
        ''' Each recognised key is handled once and then exits; keys that match no branch have no
        ''' effect.
        ''' </summary>
        Public Sub KeyDown(e As KeyEventArgs)

            Try

                With _cfg

                    ' F7 moves focus to the previous control
                    If e.KeyCode = Keys.F7 Then
                        ' SelectNextControl wraps and stops only on tab stops, so F7 on the first
                        ' control moves focus to the last.
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
                        Exit Sub
                    End If

                    ' F8 moves focus to the next control
                    If e.KeyCode = Keys.F8 Then
                        _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
                        Exit Sub
                    End If

                    ' Represents the function key F12. 
                    If e.KeyCode = Keys.F12 Then
                        _cfg.Fields.MainSaveButton.Highlight()
                        Exit Sub
                    End If

                    ' Save shortcut
                    If e.Alt And e.KeyCode = Keys.S Then
                        ' Alt+S is consumed even when Save is not allowed; MainSaveButton_Click
                        ' checks the same permission again before saving.
                        If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Allow Then
                            ' highlight button so user knows which button has been clicked
                            .Fields.MainSaveButton.Select()
                            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If

                    ' Represents the function key F11. 
                    If e.KeyCode = Keys.F11 Then
                        _cfg.Fields.MainCancelButton.Highlight()
                        Exit Sub
                    End If

                    ' Cancel shortcut
                    If e.Alt And e.KeyCode = Keys.C Then
                        If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Allow Then
                            .Fields.MainCancelButton.Select()
                            ' Alt+C goes straight to CancelButton_Click, which closes the dialog
                            ' without checking for unsaved changes.
                            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
                        End If
                        Exit Sub
                    End If


                End With

            Catch sdex As Structures.ScreenDataException
                ' A ScreenDataException passes its parameter text and user message on; any other
                ' exception passes only the exception itself.
                _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)

            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing)

            Finally
                ' The abort flag lives on the configuration, so this check also fires if the flag
                ' was set before this call.
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        Public Sub VirtualCurrencyNotesTextBox_TextChanged(sender As Object, e As EventArgs)

            Try

                With _cfg.Fields

                    ' mark screen as having unsaved changes
                    _cfg.DataBinder.IsDirty = True

                    ' ValueChanged refresh reads the dirty flag just set, so Save becomes allowed
                    ' and Cancel takes its "&Cancel" caption.
                    Main_RefreshControlPermissions(UserInteractionType.ValueChanged)

                End With

            Catch sdex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        Public Sub VirtualCurrencyYNAnswerIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            Try

                With _cfg.Fields
                    ' Both branches clear the notes, so any change of answer empties the notes box
                    ' before RefreshState decides whether it is shown.
                    If Not .VirtualCurrencyYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .VirtualCurrencyNotesTextBox.Value = Nothing
                    End If

                    If .VirtualCurrencyYNAnswerIDComboBox.SelectedValue.HasValue Then
                        .VirtualCurrencyNotesTextBox.Value = Nothing
                    End If

                    _cfg.DataBinder.IsDirty = True

                    Main_RefreshControlPermissions(UserInteractionType.ValueChanged)

                    ' Runs after the permission refresh because the notes box's visibility depends
                    ' on the newly selected answer.
                    RefreshState()

                End With

            Catch sdex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Because this constant is True, Save's modal permission depends only on the dirty flag.
        ''' </summary>
        Private Const mySaveDialog As Boolean = True

        Public Sub Main_RefreshControlPermissions(userInteractionType As UserInteractionType, Optional gridName As String = Nothing)

            Static lastIsDirty As Boolean

            With _cfg.Fields

                ' AUTO DIRTY CHECK ON SAVE BUTTON
                Dim isDirty As Boolean = _cfg.DataBinder.IsDirty
                Dim showSaveDialog As Boolean = mySaveDialog

                If isDirty <> lastIsDirty Then
                    lastIsDirty = isDirty
                End If

                ' SET PERMISSIONS _ CAPTION ON SAVE CONTROL
                If isDirty And showSaveDialog Then
                    ' On a fresh load IsDirty is False, so Save gets None until a field changes.
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allow
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = Security.PermissionType.None
                End If


                ' SET PERMISSIONS _ CAPTION ON CANCEL CONTROL
                If Not isDirty Then
                    ' A clean screen restores the default caption; a dirty one shows "&Cancel",
                    ' whose ampersand gives the C mnemonic. Cancel's modal permission is Allow in
                    ' both cases.
                    .MainCancelButton.ResetCaption()
                Else
                    .MainCancelButton.Caption = "&Cancel"
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = Security.PermissionType.Allow

            End With

        End Sub


        Protected Function GetState() As State
            With _cfg.Fields
                ' Argument order follows the State constructor: Add when there is no TaxReturnID,
                ' Edit when there is one. ExactMatch against True makes a null flag count as
                ' false. OrElse keeps SelectedDataRow from being read when nothing is selected; an
                ' answer row whose ISYES is False makes the last flag True and hides the notes.
                Return New State(Not .TaxReturnID.HasValue, .TaxReturnID.HasValue, GeneralHelpers.ExactMatch(.IsNotValidNationality, True), GeneralHelpers.ExactMatch(.TaxReturnStatusID_IsFinal, True), Not .VirtualCurrencyYNAnswerIDComboBox.SelectedValue.HasValue OrElse Not GeneralHelpers.ExactMatch(.VirtualCurrencyYNAnswerIDComboBox.SelectedDataRow.Field(Of Boolean)(YNAnswer.Fields.ISYES), True))
            End With
        End Function
        Public Sub RefreshState()

            Try
                With _cfg.Fields
                    ' Order matters: reset the three controls, mark NotVisible where a flag
                    ' applies, then apply. Without the reset, a NotVisible left over from an
                    ' earlier state would stay after its condition cleared.
                    _currentState = GetState()

                    .MainSaveButton.ControlPermissions.ResetState()

                    .VirtualCurrencyNotesTextBox.ControlPermissions.ResetState()

                    .VirtualCurrencyYNAnswerIDComboBox.ControlPermissions.ResetState()


                    If _currentState.IsNotValidNationality Then .VirtualCurrencyNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.NotVisible
                    If _currentState.TaxReturnStatusID_IsFinal Then .VirtualCurrencyNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.NotVisible
                    ' Notes show only when nationality is valid, the return is not final and the
                    ' answer is yes; the combo box ignores the answer flag.
                    If _currentState.VirtualCurrencyYNAnswerID_IsNotYes Then .VirtualCurrencyNotesTextBox.ControlPermissions.StatePermissionType = Security.PermissionType.NotVisible

                    If _currentState.IsNotValidNationality Then .VirtualCurrencyYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.NotVisible
                    If _currentState.TaxReturnStatusID_IsFinal Then .VirtualCurrencyYNAnswerIDComboBox.ControlPermissions.StatePermissionType = Security.PermissionType.NotVisible


                    ' Save is hidden for an invalid nationality or a final return, whatever the
                    ' dirty state.
                    If _currentState.IsNotValidNationality Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.NotVisible
                    If _currentState.TaxReturnStatusID_IsFinal Then .MainSaveButton.ControlPermissions.StatePermissionType = Security.PermissionType.NotVisible

                    ' apply the state permission type to the current permission type
                    .VirtualCurrencyNotesTextBox.ControlPermissions.ApplyPermissionType()
                    ' apply the state permission type to the current permission type
                    .VirtualCurrencyYNAnswerIDComboBox.ControlPermissions.ApplyPermissionType()

                    '  apply states to main parent screen, historically non-cf panels
                    .MainSaveButton.ControlPermissions.ApplyPermissionType()

                End With

            Catch sdex As Structures.ScreenDataException
                _cfg.SetAbortAndClose(sdex, sdex.Message, sdex.ParameterText, sdex.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex, Nothing, Nothing, Nothing)
            Finally
                If _cfg.IsAbortAndClose Then
                    MainForm.ScreenCriticalError(_cfg)
                End If
            End Try

        End Sub


        ''' <summary>
        ''' Gates in order: current permission must be Allow, then Main_PreSave must return True;
        ''' either failure exits without saving. The outcome then depends on Main_Save's result.
        ''' </summary>
        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

            Dim isClosing As Boolean = True

            With _cfg.Fields

                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> Security.PermissionType.Allow Then
                    Exit Sub
                End If

                If Not _cfg.DataBinder.Main_PreSave() Then
                    Exit Sub
                End If

                Dim allSaved As Boolean = _cfg.DataBinder.Main_Save()
                ' setting save and close here

                If allSaved And isClosing Then
                    ' IsCloseOnSave defaults to True in the configuration, so by default a
                    ' successful save closes the dialog with OK.
                    If _cfg.IsCloseOnSave Then
                        ' close form
                        _cfg.DialogForm.DialogResult = DialogResult.OK
                    Else
                        If Not _cfg.IsResetOnSave Then
                            ' Clearing IsInitialised makes Refresh reload the controls; the saved
                            ' TaxReturnID is copied into the spawn parameters first so the reload
                            ' targets that record.
                            _cfg.IsInitialised = False
                            _cfg.SpawnParameters.TaxReturnID = .TaxReturnID
                            _cfg.Refresh()
                        End If
                    End If
                End If

                If allSaved And isClosing Then
                    ' The reset path refreshes without copying the TaxReturnID into the spawn
                    ' parameters.
                    If _cfg.IsResetOnSave Then
                        _cfg.IsInitialised = False
                        _cfg.Refresh()
                    End If
                End If

            End With

        End Sub


        ''' <summary>
        ''' Sets the Cancel result and closes at once; no dirty check or prompt happens here.
        ''' </summary>
        Public Sub CancelButton_Click(sender As Object, e As EventArgs)

            With _cfg.Fields
                _cfg.DialogForm.DialogResult = DialogResult.Cancel
                _cfg.DialogForm.Close()
            End With

        End Sub


#Region " HELPER TASKS "

#End Region

    End Class


End Namespace
