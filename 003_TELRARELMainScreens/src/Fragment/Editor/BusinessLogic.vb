' Handles the editor dialog's keyboard shortcuts and its cancel action, using the shared
' Configuration for fields and the dialog form. Any exception raised during key handling is
' recorded with SetAbortAndClose and then passed to MainForm.ScreenCriticalError.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Common
Imports TELRAREL.Common.Exceptions
Imports TELRAREL.Common.Structures


Namespace Fragment.Editor
	Public Class BusinessLogic
		Private ReadOnly _cfg As Configuration

		Public Sub New(config As Configuration)
			_cfg = config
		End Sub

		Public Sub KeyDown(e As KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F11 Then
						_cfg.Fields.MainCancelButton.Highlight()
					ElseIf (e.Alt And e.KeyCode = Keys.C) AndAlso _cfg.Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = Security.PermissionType.Modify Then
						_cfg.Fields.MainCancelButton.Select()
						CancelButton_Click(Nothing, Nothing)
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage)
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try
		End Sub

		''' <summary>
		''' Cancel Button clicked
		''' </summary>
		Public Sub CancelButton_Click(sender As Object, e As EventArgs)
			With _cfg.Fields
				_cfg.DialogForm.DialogResult = DialogResult.Cancel
				_cfg.DialogForm.Close()
			End With
		End Sub

	End Class
End Namespace
