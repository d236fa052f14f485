' Connects the editor's controls to their handlers in BusinessLogic when it is constructed: the
' save, cancel and add buttons, the grid's button and double-click events, and the combo's value
' change. It needs Fields and BusinessLogic already built on the Configuration it is given.
Namespace TaxReturn_NonUSCapitalGainNonProperty.Editor

    Public Class Controller

        Public Sub New(config As Configuration)

            With config
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.Main_AddTaxCapitalGainButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXCAPITALGAINBUTTON_Click
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

				AddHandler .Fields.NonUSCapitalGainNonPropertyYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.NonUSCapitalGainNonPropertyYNAnswerIDComboBox_SelectedValueChanged

			End With

        End Sub

    End Class
End Namespace
