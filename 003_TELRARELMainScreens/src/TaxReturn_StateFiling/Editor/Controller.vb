' Wires the screen's save, cancel, add, grid and combo box events to BusinessLogic handlers when
' Configuration creates it, so Fields and BusinessLogic must already exist; the Is Nothing guard
' means one Controller per configuration.
#Region " Imports "

Imports TELRAREL.Main
Imports RalnoRo.WinForms

#End Region

Namespace TaxReturn_StateFiling.Editor
	Public Class Controller

		Sub New(config As Configuration)

			With config

				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.Main_AddTaxStateFilingButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXSTATEFILINGBUTTON_Click
				' The grid sends both button clicks and row double-clicks to separate handlers.
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
				AddHandler .Fields.StateFilingYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.StateFilingYNAnswerIDComboBox_SelectedValueChanged

			End With

		End Sub

	End Class
End Namespace
