Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Namespace Login_Instance.Editor

Public Class BusinessLogic

  Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config

    End Sub

  ''' <summary>
  ''' Screen shortcuts: F7 and F8 move focus back and forward, F12 and F11 only highlight Log In and
  ''' Close, and Alt+L and Alt+C press them.
  ''' </summary>
  Public Sub KeyDown(e As KeyEventArgs)
    Try

      With _cfg

        If e.KeyCode = Keys.F7 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, False)
          Exit Sub
        End If
        If e.KeyCode = Keys.F8 Then
          _cfg.SelectNextControl(_cfg.Screen.ActiveControl, True)
          Exit Sub
        End If

        If e.KeyCode = Keys.F12 Then
          _cfg.Fields.MainSaveButton.Highlight()
          Exit Sub
        End If

        If e.Alt And e.KeyCode = Keys.L Then
          If .Fields.MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.MainSaveButton.Select()
            .BusinessLogic.MainSaveButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If

        If e.KeyCode = Keys.F11 Then
          _cfg.Fields.MainCancelButton.Highlight()
          Exit Sub
        End If

        If e.Alt And e.KeyCode = Keys.C Then
          If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then
            .Fields.MainCancelButton.Select()
            .BusinessLogic.CancelButton_Click(Nothing, Nothing)
          End If
          Exit Sub
        End If

      End With


    Catch edx As ScreenDataException
      _cfg.SetAbortAndClose(edx, edx.Message, edx.ParameterText, edx.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub


''' <summary>
''' Field event handler. Is hooked up to <see cref="Fields.UserNameTextBox"/>.TextChanged event.
''' </summary>
  Public Sub UserNameTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      _cfg.DataBinder.IsDirty = True
      Main_RefreshControlPermissions(UserInteractionType.Unknown)

    Catch edx As ScreenDataException
      _cfg.SetAbortAndClose(edx, edx.Message, edx.ParameterText, edx.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

''' <summary>
''' Field event handler. Is hooked up to <see cref="Fields.PasswordTextBox"/>.TextChanged event.
''' </summary>
  Public Sub PasswordTextBox_TextChanged(sender As Object, e As EventArgs)
    Try
      _cfg.DataBinder.IsDirty = True
      Main_RefreshControlPermissions(UserInteractionType.Unknown)

    Catch edx As ScreenDataException
      _cfg.SetAbortAndClose(edx, edx.Message, edx.ParameterText, edx.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

''' <summary>
''' Log In is always offered; the reset needs a user name to send.
''' </summary>
  Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

    With _cfg.Fields
      .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      If String.IsNullOrWhiteSpace(.UserNameTextBox.Value) Then
        .PasswordResetButton.ControlPermissions.ModalPermissionType = PermissionType.Disabled
      Else
        .PasswordResetButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      End If
      .PasswordResetButton.ControlPermissions.ApplyPermissionType()
    End With
  End Sub


''' <summary>
''' Field event handler. Is hooked up to <see cref="Fields.MainSaveButton"/>.Click event.
''' </summary>
  Public Sub MainSaveButton_Click(sender As Object, e As EventArgs)

    Try
      With _cfg.Fields

        If .MainSaveButton.ControlPermissions.CurrentPermissionType = PermissionType.Enabled Then

          If _cfg.DataBinder.Main_PreSave() Then

            ' Signed in: the dialog closes with OK and the main window opens.
            If _cfg.DataBinder.Main_Save() Then
              _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
            Else
              .PasswordTextBox.Select()
            End If

          End If

        End If
      End With

    Catch edx As ScreenDataException
      _cfg.SetAbortAndClose(edx, edx.Message, edx.ParameterText, edx.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try

  End Sub

''' <summary>
''' Field event handler. Is hooked up to <see cref="Fields.PasswordResetButton"/>.Click event.
''' </summary>
  Public Sub PasswordResetButton_Click(sender As Object, e As EventArgs)
    Try
      _cfg.DataBinder.PasswordReset()

    Catch edx As ScreenDataException
      _cfg.SetAbortAndClose(edx, edx.Message, edx.ParameterText, edx.UserErrorMessage)
    Catch ex As Exception
      _cfg.SetAbortAndClose(ex)
    Finally
      If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
    End Try
  End Sub

''' <summary>
''' Field event handler. Is hooked up to <see cref="Fields.MainCancelButton"/>.Click event.
''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      ' Closing without signing in ends the program.
      _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
      _cfg.DialogForm.Close()
    End With
  End Sub

End Class


End Namespace
