' Handles keyboard shortcuts, closing and field colouring for the change-log editor dialog,
' working on controls reached through the shared configuration. KeyDown maps F11 to highlighting
' the cancel button and Alt+C to running the cancel handler when that button is enabled, and
' routes any failure into the configuration's abort-and-close state. CancelButton_Click ends the
' dialog with a Cancel result. ApplyTrafficLight recolours five read-only text boxes from the
' optional traffic-light id.
Imports System.Windows.Forms
Imports RalnoRo.WinForms.Base
Imports TELRAREL.Common.Diagnostics
Imports TELRAREL.Common.Structures

Namespace ChangeLog.Editor
Public Class BusinessLogic

	Private ReadOnly _cfg As Configuration

	Public Sub New(ByVal config As Configuration)

		_cfg = config

	End Sub

	''' <summary>
	''' Exceptions are recorded with SetAbortAndClose instead of propagating. The Finally block
	''' tests IsAbortAndClose on every exit, not only after a catch, and reports a critical screen
	''' error whenever it is set.
	''' </summary>
	Public Sub KeyDown(ByVal e As KeyEventArgs)

		With _cfg

			Try

				With .Fields

					If e.KeyCode = Keys.F11 Then
						_cfg.Fields.MainCancelButton.Highlight()

					ElseIf e.Alt And e.KeyCode = Keys.C Then
						' Alt+C does nothing unless the cancel button's current permission is
						' Enabled, so the shortcut cannot act through a button with any other
						' permission.
						If .MainCancelButton.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
							.MainCancelButton.Select()
							' The handler reads neither argument, so passing Nothing for both is
							' enough.
							_cfg.BusinessLogic.CancelButton_Click(Nothing, Nothing)
						End If

					End If

				End With

			Catch ex As ScreenDataException
				.SetAbortAndClose(ex, ex.Message, ex.ParameterText, ex.UserErrorMessage, Nothing, "ChangeLog.Editor.BusinessLogic", NameOf(KeyDown))
			Catch ex As Exception
				.SetAbortAndClose(ex)
			Finally
				If .IsAbortAndClose Then
					MainForm.ScreenCriticalError(_cfg)
				End If
			End Try

		End With

	End Sub

	''' <summary>
	''' Sender and event arguments are not read; the Cancel result is set before Close so the code
	''' that showed the dialog receives it.
	''' </summary>
	Public Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs)

		With _cfg.Fields

			With _cfg.DialogForm
				.DialogResult = DialogResult.Cancel
				.Close()
			End With

		End With

	End Sub

	Friend Sub ApplyTrafficLight()

		' Each of the five boxes follows the same steps: reset the fore colour to its default and
		' the read-only background to grey, override both when TrafficLightID has a value, then
		' re-apply its permission type once the colours have changed. For example, with no
		' TrafficLightID a box ends up with a grey background and the default text colour.
		With _cfg.Fields

			.AddedTextTextBox.ForeColor = Nothing
			.AddedTextTextBox.ReadOnlyBackColor = Helpers.TrafficLightHelper.TrafficLightBGColour(TELRAREL.Common.DAL.Constants.Enums.TrafficLight.Grey)
			If .TrafficLightID.HasValue Then
				.AddedTextTextBox.ForeColor = Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
				.AddedTextTextBox.ReadOnlyBackColor = Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
			End If
			.AddedTextTextBox.ControlPermissions.ApplyPermissionType()
			.ChangeLogTypeNameTextBox.ForeColor = Nothing
			.ChangeLogTypeNameTextBox.ReadOnlyBackColor = Helpers.TrafficLightHelper.TrafficLightBGColour(TELRAREL.Common.DAL.Constants.Enums.TrafficLight.Grey)
			If .TrafficLightID.HasValue Then
				.ChangeLogTypeNameTextBox.ForeColor = Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
				.ChangeLogTypeNameTextBox.ReadOnlyBackColor = Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
			End If
			.ChangeLogTypeNameTextBox.ControlPermissions.ApplyPermissionType()
			.ItemNameTextBox.ForeColor = Nothing
			.ItemNameTextBox.ReadOnlyBackColor = Helpers.TrafficLightHelper.TrafficLightBGColour(TELRAREL.Common.DAL.Constants.Enums.TrafficLight.Grey)
			If .TrafficLightID.HasValue Then
				.ItemNameTextBox.ForeColor = Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
				.ItemNameTextBox.ReadOnlyBackColor = Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
			End If
			.ItemNameTextBox.ControlPermissions.ApplyPermissionType()
			.ItemTypeNameTextBox.ForeColor = Nothing
			.ItemTypeNameTextBox.ReadOnlyBackColor = Helpers.TrafficLightHelper.TrafficLightBGColour(TELRAREL.Common.DAL.Constants.Enums.TrafficLight.Grey)
			If .TrafficLightID.HasValue Then
				.ItemTypeNameTextBox.ForeColor = Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
				.ItemTypeNameTextBox.ReadOnlyBackColor = Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
			End If
			.ItemTypeNameTextBox.ControlPermissions.ApplyPermissionType()
			.ParentItemNameTextBox.ForeColor = Nothing
			.ParentItemNameTextBox.ReadOnlyBackColor = Helpers.TrafficLightHelper.TrafficLightBGColour(TELRAREL.Common.DAL.Constants.Enums.TrafficLight.Grey)
			If .TrafficLightID.HasValue Then
				.ParentItemNameTextBox.ForeColor = Helpers.TrafficLightHelper.TrafficLightFGColour(.TrafficLightID.Value)
				.ParentItemNameTextBox.ReadOnlyBackColor = Helpers.TrafficLightHelper.TrafficLightBGColour(.TrafficLightID.Value)
			End If
			.ParentItemNameTextBox.ControlPermissions.ApplyPermissionType()

		End With

	End Sub

End Class
End Namespace
