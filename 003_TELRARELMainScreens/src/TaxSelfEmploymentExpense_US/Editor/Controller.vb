' Connects the editor's field and button events to the matching BusinessLogic handlers when the
' controller is built from a configuration. Handlers are never removed here, so building a second
' controller on the same configuration would run each handler twice per event.
Namespace TaxSelfEmploymentExpense_US.Editor

  Public Class Controller
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.ExpenseAmtTextBox.TextChanged, AddressOf .BusinessLogic.ExpenseAmtTextBox_TextChanged
        AddHandler .Fields.ExpenseTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ExpenseTypeIDComboBox_SelectedValueChanged
        AddHandler .Fields.OtherExpenseTextTextBox.TextChanged, AddressOf .BusinessLogic.OtherExpenseTextTextBox_TextChanged
        AddHandler .Fields.TaxSelfEmploymentIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxSelfEmploymentIDComboBox_SelectedValueChanged
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
      End With
    End Sub
  End Class

End Namespace
