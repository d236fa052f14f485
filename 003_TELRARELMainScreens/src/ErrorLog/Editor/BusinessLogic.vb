' Handles keyboard shortcuts and the Cancel button for the error log editor dialog. F11 highlights
' the Cancel button, and Alt+C selects it and runs the same cancel path, which sets
' DialogResult.Cancel and closes the dialog.
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.Helpers

Namespace ErrorLog.Editor

	Public Class BusinessLogic

		Private ReadOnly _cfg As Configuration

		Sub New(ByVal config As Configuration)
			_cfg = config
		End Sub

		Sub KeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
			Try
				With _cfg
					If e.KeyCode = Keys.F11 Then
						.Fields.MainCancelButton.Highlight()
					ElseIf e.Alt And e.KeyCode = Keys.C Then
						' Alt+C cancels only when the button's current permission is Ok; otherwise
						' the key press does nothing.
						If .Fields.MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Ok Then
							.Fields.MainCancelButton.Select()
							.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If
					End If
				End With
			Catch ex As ScreenDataException
				_cfg.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, , , "KeyDown")
			Catch ex As Exception
				_cfg.SetAbortAndClose(ex)
			Finally
				If _cfg.IsAbortAndClose Then MainForm.ScreenCriticalError(_cfg)
			End Try
		End Sub

		Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
			With _cfg
				.DialogForm.DialogResult = System.Windows.Forms.DialogResult.Cancel
				.DialogForm.Close()
			End With
		End Sub

		
	End Class

End Namespace
