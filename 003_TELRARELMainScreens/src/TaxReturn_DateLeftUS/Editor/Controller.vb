' Connects the dialog's controls to their BusinessLogic handlers. The constructor attaches the
' click handlers of the save and cancel buttons and the change events of every combo box, date
' picker and text box. It reads config.Fields and config.BusinessLogic, so both must already exist
' when Configuration.Initialise creates it. It keeps no state of its own, and no handler is ever
' removed here.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace TaxReturn_DateLeftUS.Editor

	Public Class Controller
		''' <summary>
		''' Each Controller adds the handlers again, so a second instance for the same configuration
		''' would make every handler run twice per event.
		''' </summary>
		Public Sub New(config As Configuration)
			With config

				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

				' Combo boxes report SelectedValueChanged, date pickers ValueChanged, and the text
				' box TextChanged; each goes to the BusinessLogic method named after that control.
				AddHandler .Fields.LivedInUSYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LivedInUSYNAnswerIDComboBox_SelectedValueChanged
				AddHandler .Fields.SpouseLivedInUSYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseLivedInUSYNAnswerIDComboBox_SelectedValueChanged
				AddHandler .Fields.SpouseUSDepartureDateDatePicker.ValueChanged, AddressOf .BusinessLogic.SpouseUSDepartureDateDatePicker_ValueChanged
				AddHandler .Fields.SpouseUSReturnDateDatePicker.ValueChanged, AddressOf .BusinessLogic.SpouseUSReturnDateDatePicker_ValueChanged
				AddHandler .Fields.SpouseUSReturnYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseUSReturnYNAnswerIDComboBox_SelectedValueChanged
				AddHandler .Fields.USDepartureDateDatePicker.ValueChanged, AddressOf .BusinessLogic.USDepartureDateDatePicker_ValueChanged
				AddHandler .Fields.USDepartureTextTextBox.TextChanged, AddressOf .BusinessLogic.USDepartureTextTextBox_TextChanged
				AddHandler .Fields.USReturnDateDatePicker.ValueChanged, AddressOf .BusinessLogic.USReturnDateDatePicker_ValueChanged
				AddHandler .Fields.USReturnYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USReturnYNAnswerIDComboBox_SelectedValueChanged

			End With

		End Sub
	End Class

End Namespace
