Namespace TaxPropertyExpense.Editor

  ''' <summary>
  ''' Routes control events to BusinessLogic. Configuration creates this only once, after Fields and
  ''' BusinessLogic, so each handler is attached once.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' Handlers are only added here and never removed. Building a second Controller on the same
    ''' Fields would run each BusinessLogic handler twice per event.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        ' The two text boxes report TextChanged, so their handlers fire on each keystroke.
        AddHandler .Fields.ExpenseAmtTextBox.TextChanged, AddressOf .BusinessLogic.ExpenseAmtTextBox_TextChanged
        AddHandler .Fields.OtherExpenseTextTextBox.TextChanged, AddressOf .BusinessLogic.OtherExpenseTextTextBox_TextChanged
        ' The three combos report SelectedValueChanged rather than a text change.
        AddHandler .Fields.TaxPropertyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxPropertyIDComboBox_SelectedValueChanged
        AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
        AddHandler .Fields.ExpenseTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ExpenseTypeIDComboBox_SelectedValueChanged
        ' Save, Cancel and Delete each map to a single BusinessLogic handler.
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
      End With
    End Sub
  End Class

End Namespace
