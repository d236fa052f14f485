' Subscribes BusinessLogic handlers to the save, delete and cancel clicks and to value changes in
' the currency, amount, description and expense type controls, so every user edit reaches
' BusinessLogic. It needs Configuration to have built Fields and BusinessLogic first.
Namespace TaxExpense_FEIEExpense.Editor

' TaxExpense_FEIEExpense.Editor MVC Controller.  Wires up UI events to the BusinessLogic.
Public Class Controller

   ''' <summary>
   ''' Nothing here detaches these handlers, so each Controller instance adds one subscription per
   ''' event.
   ''' </summary>
   Public Sub New(ByVal config As Configuration)
      With config
         AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
         AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
         AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
         AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
         AddHandler .Fields.ExpenseAmtTextBox.TextChanged, AddressOf .BusinessLogic.ExpenseAmtTextBox_TextChanged
         AddHandler .Fields.OtherExpenseTextTextBox.TextChanged, AddressOf .BusinessLogic.OtherExpenseTextTextBox_TextChanged
         AddHandler .Fields.ExpenseTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ExpenseTypeIDComboBox_SelectedValueChanged

      End With
   End Sub
End Class
End Namespace
