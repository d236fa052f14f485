' Connects the property editor's buttons, text boxes, combo boxes and date pickers to handler
' methods of the configuration's business logic object, so every user action on the page is passed
' to that one object. Controller keeps no state of its own; the subscriptions it makes last as
' long as the controls do, since nothing here removes them.
Namespace TaxProperty.Editor
Public Class Controller
	''' <summary>
	''' Creates a new controller for the page.
	''' </summary>
	Public Sub New(config As Configuration)

		' Fields and BusinessLogic are read once, so their controls and object must already exist.
		' Swapping either one on config later does not move the handlers it already attached.
		With config
			' Each AddHandler adds a subscription. Building a second Controller on the same config
			' makes every handler run twice per event.
			AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			AddHandler .Fields.Main_EditAddressButton.Click, AddressOf .BusinessLogic.MAIN_EDITADDRESSBUTTON_Click
			' ValueChanged fires on programmatic date changes too, not only user picks, so this
			' handler also runs when the form is filled in code.
			AddHandler .Fields.ConvertToRentDateDatePicker.ValueChanged, AddressOf .BusinessLogic.ConvertToRentDateDatePicker_ValueChanged
			AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
			' TextChanged fires on every keystroke, so handlers see partial input such as "12" on
			' the way to "125".
			AddHandler .Fields.CurrentValueTextBox.TextChanged, AddressOf .BusinessLogic.CurrentValueTextBox_TextChanged
			AddHandler .Fields.EverRentedYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.EverRentedYNAnswerIDComboBox_SelectedValueChanged
			AddHandler .Fields.LandValueTextBox.TextChanged, AddressOf .BusinessLogic.LandValueTextBox_TextChanged
			AddHandler .Fields.OtherIncomeAmtTextBox.TextChanged, AddressOf .BusinessLogic.OtherIncomeAmtTextBox_TextChanged
			AddHandler .Fields.OtherRelationshipTextTextBox.TextChanged, AddressOf .BusinessLogic.OtherRelationshipTextTextBox_TextChanged
			AddHandler .Fields.OwnershipPercentTextBox.TextChanged, AddressOf .BusinessLogic.OwnershipPercentTextBox_TextChanged
			AddHandler .Fields.PropertyExpenseDocYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PropertyExpenseDocYNAnswerIDComboBox_SelectedValueChanged
			AddHandler .Fields.PropertyExpenseYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PropertyExpenseYNAnswerIDComboBox_SelectedValueChanged
			AddHandler .Fields.PropertyImprovementYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.PropertyImprovementYNAnswerIDComboBox_SelectedValueChanged
			AddHandler .Fields.PurchaseDateDatePicker.ValueChanged, AddressOf .BusinessLogic.PurchaseDateDatePicker_ValueChanged
			AddHandler .Fields.PurchasePriceTextBox.TextChanged, AddressOf .BusinessLogic.PurchasePriceTextBox_TextChanged
			AddHandler .Fields.RentAmtTextBox.TextChanged, AddressOf .BusinessLogic.RentAmtTextBox_TextChanged
			AddHandler .Fields.RentDaysTextBox.TextChanged, AddressOf .BusinessLogic.RentDaysTextBox_TextChanged
			AddHandler .Fields.ResidentDaysTextBox.TextChanged, AddressOf .BusinessLogic.ResidentDaysTextBox_TextChanged
			AddHandler .Fields.SharedOwnershipYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SharedOwnershipYNAnswerIDComboBox_SelectedValueChanged
			AddHandler .Fields.TaxRelationshipIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxRelationshipIDComboBox_SelectedValueChanged
			' SelectedValueChanged can also fire when code sets the list or its value.
			AddHandler .Fields.TSJTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TSJTypeIDComboBox_SelectedValueChanged
		End With
	End Sub

End Class
End Namespace
