Imports RalnoRo
Imports TELRAREL.Common.Structures

Namespace EngagementLetter.Editor
    ''' <summary>
    ''' Screen logic of the engagement letter editor: only the currency can change; Save goes through the
    ''' data binder's and the custom pre-save checks (the latter asks before a currency change), then
    ''' closes the dialog.
    ''' </summary>
    Public Class BusinessLogic

        ''' <summary>
        ''' This is set once by the constructor. Every handler reads Fields, DataBinder and the
        ''' dialog through it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' F11 and F12 highlight Cancel and Save, and Alt+S and Alt+C press them.
        ''' </summary>
        Public Sub KeyDown(ByVal e As KeyEventArgs)
            ' Any exception from a key action is reported in the Finally as a critical screen
            ' error.
            Try
                With _cfg.Fields
                    ' The If chain checks in order and acts on the first match. F12 and F11 only
                    ' highlight a button, while Alt+S and Alt+C press one.
                    If e.KeyCode = Keys.F12 Then
                        .MainSaveButton.Highlight()
                    ElseIf e.Alt AndAlso e.KeyCode = Keys.S Then
                        ' Alt+S does nothing unless Save is currently Granted, which is true only
                        ' while there are unsaved changes. Alt+C has no such check.
                        If .MainSaveButton.ControlPermissions.CurrentPermissionType = WinForms.Security.PermissionType.Granted Then
                            .MainSaveButton.Select()
                            MainSaveButton_Click(Nothing, Nothing)
                        End If
                    ElseIf e.KeyCode = Keys.F11 Then
                        .MainCancelButton.Highlight()
                    ElseIf e.Alt AndAlso e.KeyCode = Keys.C Then
                        .MainCancelButton.Select()
                        CancelButton_Click(Nothing, Nothing)
                    End If
                End With
            Catch sdx As ScreenDataException
                _cfg.SetAbortAndClose(sdx, sdx.Message, sdx.ParameterText, sdx.UserErrorMessage)
            Catch ex As Exception
                _cfg.SetAbortAndClose(ex)
            Finally
                If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
            End Try
        End Sub

        Public Sub CurrencyIDComboBox_SelectedValueChanged(sender As Object, e As EventArgs)
            ' The dirty flag is set before the refresh so that Save turns Granted. Changing the
            ' currency makes IsDirty True, which grants Save and changes the Cancel caption to
            ' "&Cancel".
            _cfg.DataBinder.IsDirty = True
            Main_RefreshControlPermissions(WinForms.Constants.UserInteractionType.Normal)
        End Sub

        ''' <summary>
        ''' Save is granted only while there are unsaved changes; Cancel is always granted.
        ''' </summary>
        Public Sub Main_RefreshControlPermissions(Optional ByVal userInteractionType As WinForms.Constants.UserInteractionType = WinForms.Constants.UserInteractionType.None, Optional ByVal gridName As String = Nothing)
            With _cfg.Fields
                If _cfg.DataBinder.IsDirty Then
                    .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Granted
                    .MainCancelButton.Caption = "&Cancel"
                Else
                    .MainSaveButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Disabled
                    ' With no changes, Save is Disabled and Cancel goes back to its default
                    ' caption.
                    .MainCancelButton.ResetCaption()
                End If
                .MainCancelButton.ControlPermissions.ModalPermissionType = WinForms.Security.PermissionType.Granted
            End With
        End Sub

        Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)
            With _cfg.Fields
                ' If Save is not Granted or the data binder's pre-save fails, the custom pre-save
                ' never runs.
                If .MainSaveButton.ControlPermissions.CurrentPermissionType <> WinForms.Security.PermissionType.Granted OrElse Not _cfg.DataBinder.Main_PreSave() Then Exit Sub
                Try
                    ' A cancelled or failed custom pre-save stops the save.
                    _cfg.CustomMethodResult = _cfg.CustomMethods.Main_PreSave(sender, e)
                    If Not _cfg.CustomMethodResult.Success Then
                        If _cfg.CustomMethodResult.HasMessage Then WinForms.Helpers.MessageBoxHelper.ShowOK(_cfg.CustomMethodResult.UserMessage, False)
                        Exit Sub
                    End If
                Catch ex As Exception
                    ' An exception from the custom pre-save is logged and shown as "An error
                    ' occurred while performing the pre save action:", two line breaks and the
                    ' message. The save does not happen.
                    MainForm.LogCustomMethodException(ex)
                    MessageBoxHelper.ShowOK(String.Format("{0} performing the pre save action:{1}{2}{3}", "An error occurred while", vbCrLf, vbCrLf, ex.Message), False)
                    Exit Sub
                End Try
                ' When the save fails, the dialog stays open with its changes.
                If Not _cfg.DataBinder.Main_Save() Then Exit Sub
                If _cfg.IsCloseOnSave Then
                    _cfg.DialogForm.DialogResult = DialogResult.OK
                Else
                    ' Clearing IsInitialised and passing the saved EngagementLetterID makes the
                    ' Refresh below run as a first load for that record.
                    _cfg.IsInitialised = False
                    _cfg.SpawnParameters.EngagementLetterID = .EngagementLetterID
                    _cfg.Refresh()
                End If
            End With
        End Sub

        Public Sub CancelButton_Click(sender As Object, e As EventArgs)
            ' Cancel closes without checking the dirty flag, so unsaved changes are dropped.
            _cfg.DialogForm.DialogResult = DialogResult.Cancel
            ' DialogResult is set to Cancel before the close.
            _cfg.DialogForm.Close()
        End Sub

    End Class
End Namespace
