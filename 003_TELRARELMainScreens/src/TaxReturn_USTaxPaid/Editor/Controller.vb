' Connects the screen's buttons, the two payment grids and the three yes/no combo boxes to their
' handlers in BusinessLogic. All wiring happens once, in the constructor, and the class keeps no
' state of its own.
Imports RalnoRo.WinForms.Controls.Grids
Namespace TaxReturn_USTaxPaid.Editor
Public Class Controller

	''' <summary>
	''' Needs config.Fields and config.BusinessLogic to exist already. The handlers attached here
	''' are not removed by this class.
	''' </summary>
	Public Sub New(config As Configuration)

		With config
			AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
			AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

			AddHandler .Fields.Main_AddTaxPayment_USStateButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXPAYMENT_USSTATEBUTTON_Click
			AddHandler .Fields.Main_AddTaxPayment_IRSButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXPAYMENT_IRSBUTTON_Click

			AddHandler .Fields.TaxPayment_IRSGrid.ButtonClick, AddressOf .BusinessLogic.TaxPayment_IRSGrid_ButtonClick
			AddHandler .Fields.TaxPayment_IRSGrid.RowDoubleClick, AddressOf .BusinessLogic.TaxPayment_IRSGrid_RowDoubleClick
			AddHandler .Fields.TaxPayment_USStateGrid.ButtonClick, AddressOf .BusinessLogic.TaxPayment_USStateGrid_ButtonClick
			AddHandler .Fields.TaxPayment_USStateGrid.RowDoubleClick, AddressOf .BusinessLogic.TaxPayment_USStateGrid_RowDoubleClick

			AddHandler .Fields.IRSYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.IRSYNAnswerIDComboBox_SelectedValueChanged
			AddHandler .Fields.USStateTaxYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USStateTaxYNAnswerIDComboBox_SelectedValueChanged
			AddHandler .Fields.USTaxYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USTaxYNAnswerIDComboBox_SelectedValueChanged

		End With

	End Sub


End Class
End Namespace
