' Connects the editor's buttons, text boxes and expense-type combo box to their BusinessLogic
' handlers. All wiring happens in the constructor, so Configuration must have built Fields and
' BusinessLogic first; no handler is ever removed.
Imports RalnoRo.WinForms

Namespace TaxExpense_USExpense.Editor

  Public Class Controller

    ''' <summary>
    ''' Configuration creates a Controller only when none exists, so each handler is attached once.
    ''' </summary>
    Public Sub New(config As Configuration)

      With config
        AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
        AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
        AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.ExpenseAmtTextBox.TextChanged, AddressOf .BusinessLogic.ExpenseAmtTextBox_TextChanged
        AddHandler .Fields.OtherExpenseTextTextBox.TextChanged, AddressOf .BusinessLogic.OtherExpenseTextTextBox_TextChanged
        AddHandler .Fields.ExpenseTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ExpenseTypeIDComboBox_SelectedValueChanged
      End With

    End Sub

#Region "Control Event Handlers"

#End Region

  End Class

End Namespace
