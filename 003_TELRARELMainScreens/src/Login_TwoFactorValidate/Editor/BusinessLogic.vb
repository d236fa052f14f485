Imports TELRAREL.Common.Structures
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Security
Namespace Login_TwoFactorValidate.Editor

Public Class BusinessLogic

  Private ReadOnly _cfg As Configuration

    Public Sub New(config As Configuration)
      _cfg = config

    End Sub

  ''' <summary>
  ''' Screen shortcuts: F7 and F8 move focus back and forward, F12 and F11 only highlight Verify and
  ''' Close, and Alt+V and Alt+C press them.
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

        If e.Alt And e.KeyCode = Keys.V Then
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
''' Field event handler. Is hooked up to <see cref="Fields.AccessCodeTextBox"/>.TextChanged event.
''' </summary>
  Public Sub AccessCodeTextBox_TextChanged(sender As Object, e As EventArgs)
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
''' Verify and Close are always offered.
''' </summary>
  Public Sub Main_RefreshControlPermissions(userInteractionType As RalnoRo.WinForms.Constants.UserInteractionType, Optional gridName As String = Nothing)

    With _cfg.Fields
      .MainSaveButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
      .MainCancelButton.ControlPermissions.ModalPermissionType = PermissionType.Enabled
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

            ' The code is accepted: the dialog closes with OK.
            If _cfg.DataBinder.Main_Save() Then
              _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.OK
            Else
              .AccessCodeTextBox.Select()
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
''' Field event handler. Is hooked up to <see cref="Fields.MainCancelButton"/>.Click event.
''' </summary>
  Public Sub CancelButton_Click(sender As Object, e As EventArgs)
    With _cfg.Fields
      ' Closing gives up the sign-in.
      _cfg.DialogForm.DialogResult = Windows.Forms.DialogResult.Cancel
      _cfg.DialogForm.Close()
    End With
  End Sub

End Class


End Namespace
