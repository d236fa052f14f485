' Connects the editor's save, cancel and add buttons, its grid's button-click and row double-click
' events, and the yes/no combo box's value change to handlers on the screen's BusinessLogic, so
' user actions on these controls run through that object.
Namespace TaxReturn_USSelfEmployment.Editor
	Public Class Controller

		''' <summary>
		''' config.Fields and config.BusinessLogic must already exist when this runs, because each
		''' handler binds to the instances present at that moment.
		''' </summary>
		Public Sub New(ByVal config As Configuration)

			With config

				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.Main_AddTaxSelfEmployment_USButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXSELFEMPLOYMENT_USBUTTON_Click
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
				AddHandler .Fields.USSelfEmploymentYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.USSelfEmploymentYNAnswerIDComboBox_SelectedValueChanged

			End With
		End Sub
	End Class
End Namespace
