' Attaches the editor's control events to BusinessLogic handlers. It reads config.Fields and
' config.BusinessLogic, so both must already be built, as Configuration.Initialise arranges.
' Handlers are only added here, so a second Controller on the same configuration would attach each
' one twice; Initialise creates one only while none exists.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Base

Namespace TaxReturn_Client.Editor

	Public Class Controller

		Sub New(ByVal config As Configuration)
			With config
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				' MainCancelButton is wired to the handler named CancelButton_Click.
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.BirthDateDatePicker.ValueChanged, AddressOf .BusinessLogic.BirthDateDatePicker_ValueChanged
				AddHandler .Fields.CompositeSocialSecurityNoTextBox.TextChanged, AddressOf .BusinessLogic.CompositeSocialSecurityNoTextBox_TextChanged
				AddHandler .Fields.FirstNameTextBox.TextChanged, AddressOf .BusinessLogic.FirstNameTextBox_TextChanged
				AddHandler .Fields.LastNameTextBox.TextChanged, AddressOf .BusinessLogic.LastNameTextBox_TextChanged
				AddHandler .Fields.MiddleNameTextBox.TextChanged, AddressOf .BusinessLogic.MiddleNameTextBox_TextChanged
				AddHandler .Fields.OccupationTextBox.TextChanged, AddressOf .BusinessLogic.OccupationTextBox_TextChanged
				AddHandler .Fields.PhoneCodeCountryIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PhoneCodeCountryIDComboBox_SelectedValueChanged
				AddHandler .Fields.PhoneNoTextBox.TextChanged, AddressOf .BusinessLogic.PhoneNoTextBox_TextChanged
				AddHandler .Fields.SexIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SexIDComboBox_SelectedValueChanged
			End With
		End Sub

	End Class

End Namespace
