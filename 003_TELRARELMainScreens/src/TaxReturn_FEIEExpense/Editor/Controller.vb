' Connects the screen's button, grid and combo box events to the BusinessLogic handlers when it is
' constructed, so config must already hold Fields and BusinessLogic. Each construction adds the
' handlers again, which is why Configuration creates it only once.
Namespace TaxReturn_FEIEExpense.Editor
Public Class Controller
    Public Sub New(config As Configuration)
        With config
            AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.Main_AddTaxExpense_FEIEExpenseButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXEXPENSE_FEIEEXPENSEBUTTON_Click
            AddHandler .Fields.TaxExpense_FEIEGrid.ButtonClick, AddressOf .BusinessLogic.TaxExpense_FEIEGrid_ButtonClick
            AddHandler .Fields.TaxExpense_FEIEGrid.RowDoubleClick, AddressOf .BusinessLogic.TaxExpense_FEIEGrid_RowDoubleClick
            AddHandler .Fields.FEIEExpenseYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FEIEExpenseYNAnswerIDComboBox_SelectedValueChanged
		End With
    End Sub
End Class
End Namespace
