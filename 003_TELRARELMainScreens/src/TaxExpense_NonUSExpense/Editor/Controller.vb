Option Infer Off
Option Explicit On
Option Strict On

Namespace TaxExpense_NonUSExpense.Editor
''' <summary>
''' Only connects control events to BusinessLogic handlers. Each construction adds them again;
''' Initialise builds one Controller per Configuration.
''' </summary>
Public Class Controller
	''' <summary>
	''' Routes the three button clicks and the four edit events of the Fields controls to the
	''' matching BusinessLogic handlers of the same Configuration, keeping no reference or state of
	''' its own.
	''' </summary>
	Public Sub New(config As Configuration)
		With config
			AddHandler .Fields.MainDeleteButton.Click, AddressOf .BusinessLogic.DeleteButton_Click
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
			' SelectedValueChanged also fires when code sets the value, not only when the user
			' picks one.
			AddHandler .Fields.CurrencyIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CurrencyIDComboBox_SelectedValueChanged
			' TextChanged fires on every edit to the text, including each keystroke.
			AddHandler .Fields.ExpenseAmtTextBox.TextChanged, AddressOf .BusinessLogic.ExpenseAmtTextBox_TextChanged
			AddHandler .Fields.OtherExpenseTextTextBox.TextChanged, AddressOf .BusinessLogic.OtherExpenseTextTextBox_TextChanged
			AddHandler .Fields.ExpenseTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ExpenseTypeIDComboBox_SelectedValueChanged

		End With
	End Sub
End Class
End Namespace
