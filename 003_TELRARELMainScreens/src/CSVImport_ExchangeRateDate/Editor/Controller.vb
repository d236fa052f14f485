' Attaches the save, cancel and source-selection events to the business logic handlers, once, when
' Configuration creates the controller.
Imports RalnoRo.WinForms.Interfaces

Namespace CSVImport_ExchangeRateDate.Editor
	Public Class Controller
		Public Sub New(config As Configuration)
			With config
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.ExchangeRateSourceIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ExchangeRateSourceIDComboBox_SelectedValueChanged
			End With
		End Sub
	End Class

End Namespace
