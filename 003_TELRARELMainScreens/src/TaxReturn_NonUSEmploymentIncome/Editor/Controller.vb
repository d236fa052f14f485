Namespace TaxReturn_NonUSEmploymentIncome.Editor
''' <summary>
''' Attaches the screen's control events to the BusinessLogic handlers.
''' </summary>
Public Class Controller
	''' <summary>
	''' Fields and BusinessLogic must already exist, because each AddressOf binds to the instance
	''' present when this constructor runs.
	''' </summary>
	Sub New(config As Configuration)
		With config
			'Adds a Cancel Button Click event	
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

			'Adds a Add Tax Employment Button Click event
			AddHandler .Fields.Main_AddTaxEmploymentButton.Click, AddressOf .BusinessLogic.[MAIN_ADDTAXEMPLOYMENTBUTTON_Click]


			'Adds a ButtonClick event
			AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
			AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

			'Adds a On Change event
			AddHandler .Fields.Main_TaxEmployerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Main_TaxEmployerIDFilterComboBox_SelectedValueChanged

		End With
	End Sub
End Class

End Namespace
