' Connects the editor's buttons and data-entry controls to their BusinessLogic handlers. It is
' built by Configuration.Initialise after Fields and BusinessLogic exist and keeps no state of its
' own.
Namespace TaxInterest_US.Editor
	Public Class Controller

		Public Sub New(config As Configuration)
			With config
				AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

				' The bank account number gets a Validated handler as well as TextChanged; the
				' prior-year interest box gets no handler here.
				AddHandler .Fields.BankAccountNoTextBox.TextChanged, AddressOf .BusinessLogic.BankAccountNoTextBox_TextChanged
				AddHandler .Fields.BankAccountNoTextBox.Validated, AddressOf .BusinessLogic.BankAccountNoTextBox_Validated
				AddHandler .Fields.BankNameTextBox.TextChanged, AddressOf .BusinessLogic.BankNameTextBox_TextChanged
				AddHandler .Fields.Form1099YNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Form1099YNAnswerIDComboBox_SelectedValueChanged
				AddHandler .Fields.InterestAmtTextBox.TextChanged, AddressOf .BusinessLogic.InterestAmtTextBox_TextChanged

				AddHandler .Fields.TaxAmtTextBox.TextChanged, AddressOf .BusinessLogic.TaxAmtTextBox_TextChanged
				AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged
			End With
		End Sub

	End Class
End Namespace
