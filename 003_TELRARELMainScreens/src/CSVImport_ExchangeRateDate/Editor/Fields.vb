Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports System.Drawing

Namespace CSVImport_ExchangeRateDate.Editor
	''' <summary>
	''' Builds the header labels, the Close and Save buttons, and the exchange rate source and
	''' progress controls for the import screen, then exposes them through properties; everything it
	''' creates outside the header is assigned to the "Admin" security group.
	''' </summary>
	Public Class Fields
		Implements IFields

#Region "Fields"

		Private ReadOnly _cfg As Configuration
		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

		Public Property AppScreenID As Integer? = 5828
		Public Property MainSaveButton As Button
		Public Property MainCancelButton As Button
		''' <summary>
		''' Stays Nothing until the first RefreshControls sets it to False.
		''' </summary>
		Public Property IsImportInProgress As Boolean? = Nothing
#End Region

#Region "Controls"

		Public Property ExchangeRateSourceIDComboBox_Label As Label
		Public Property ExchangeRateSourceIDComboBox As ComboBox
		Public Property ImportProgressTextBox As NonMaskedTextBox
#End Region

		Public Sub New(configuration As Configuration)
			_cfg = configuration

			HeaderPanelTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(14f, False, False),
				.ForeColor = Color.White,
				.Caption = "Import Daily Exchange Rates File"}

			' Only the font and colour are set here, so the subtitle has no caption when
			' construction finishes.
			HeaderPanelSubTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(12f, False, False),
				.ForeColor = Color.Yellow}

			' The Close and Save buttons both use height 29 and DefaultTabStop False, so they
			' match each other in size and tab behaviour.
			MainCancelButton = New Button With {
				.Name = "CancelButton",
				.Caption = "&Close",
				.Height = 29,
				.DefaultTabStop = False}

			' Unlike the Close button, this button gets no Name and is marked IsDataAction.
			MainSaveButton = New Button With {
				.IsDataAction = True,
				.Caption = "&Save",
				.Height = 29,
				.DefaultTabStop = False}
			' "Admin" is the same group that Initialise checks before building the screen.
			MainSaveButton.ControlPermissions.SecurityGroup = "Admin"

			' The combo box and the progress text box share height 23, so they line up on the
			' form.
			ExchangeRateSourceIDComboBox = New ComboBox With {
				.Name = "ExchangeRateSourceIDComboBox",
				.IsRequired = True,
				.Height = 23}
			ExchangeRateSourceIDComboBox.ControlPermissions.SecurityGroup = "Admin"
			' The combo box gets the Edit design permission, while the progress text box gets Add.
			ExchangeRateSourceIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

			' The asterisk marks the combo box as IsRequired.
			ExchangeRateSourceIDComboBox_Label = New Label With { .Caption = "Exchange Rate Source: *" }
			' The label gets the same security group as its combo box but no design permission
			' type.
			ExchangeRateSourceIDComboBox_Label.ControlPermissions.SecurityGroup = "Admin"

			ImportProgressTextBox = New NonMaskedTextBox With {.Name = "ImportProgressTextBox", .Height = 23}
			ImportProgressTextBox.ControlPermissions.SecurityGroup = "Admin"
			ImportProgressTextBox.ControlPermissions.DesignPermissionType = PermissionType.Add
		End Sub
	End Class
End Namespace
