' Wires the editor's delete, save and cancel buttons and the amount and date change events to the
' business logic handlers held in the same configuration, once, at construction.
Namespace TaxAdvanceChildTaxCredit.Editor
Public Class Controller
	Sub New(config As Configuration)
		With config

			AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.CreditAmtTextBox.TextChanged, AddressOf .BusinessLogic.CreditAmtTextBox_TextChanged
			AddHandler .Fields.CreditDateDatePicker.ValueChanged, AddressOf .BusinessLogic.CreditDateDatePicker_ValueChanged

		End With
	End Sub
End Class
End Namespace
