Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace Fragment.Editor
	''' <summary>
	''' Holds the screen's controls and the values loaded for them.
	''' </summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Configuration passed to the constructor; it is assigned once there and never replaced,
		''' since the field is ReadOnly.
		''' </summary>
		Private ReadOnly _cfg As Configuration
		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		''' <summary>
		''' Not created in the constructor, so it stays Nothing until a caller assigns it, unlike
		''' the title and subtitle labels.
		''' </summary>
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
		Public Property AppScreenID As Integer? = 5481
		Public Property MainCancelButton As Button

		''' <summary>
		''' Both start as Nothing, so code reading them must allow for no fragment or worksheet
		''' having been loaded yet.
		''' </summary>
		Public Property FragmentID As Integer? = Nothing
		Public Property WorksheetName As String = Nothing

		Public Property FormattedFragmentTextTextBox As NonMaskedTextBox


		Public Sub New(configuration As Configuration)

			_cfg = configuration

			' The title is 14 point white text and the subtitle 12 point yellow text; the subtitle
			' gets no caption here.
			HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White}
			HeaderPanelTitleLabel.Caption = "CCH Export Code"
			HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

			' IsCancelButtonActive compares against this Name, so keep them in step.
			MainCancelButton = New Button() With {.Name = "CancelButton"}
			MainCancelButton.Caption = "&Close"
			MainCancelButton.Height = 29
			MainCancelButton.DefaultTabStop = False

			' Multi-line, with its Name matching the property name and a starting height of 23.
			FormattedFragmentTextTextBox = New NonMaskedTextBox() With {.Name = "FormattedFragmentTextTextBox", .IsMultiLine = True}
			FormattedFragmentTextTextBox.Height = 23
			' Uses the same security group checked in Initialise. ApplyInitialPermissions applies
			' this setting to the text box.
			FormattedFragmentTextTextBox.ControlPermissions.SecurityGroup = "CCH Export Import Info"
			' The group and the permission type are set together on the same ControlPermissions
			' object of the text box.
			FormattedFragmentTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.ModifyIfAlreadyHasPermission
		End Sub
	End Class
End Namespace
