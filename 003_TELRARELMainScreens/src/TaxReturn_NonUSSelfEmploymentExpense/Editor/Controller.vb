' Wires the editor's controls to the handlers on the configuration's BusinessLogic object: cancel,
' add, the grid's button click and row double-click, and the filter combo's selection change.
Imports F = TELRAREL.Main.Screens.TaxReturn_NonUSSelfEmploymentExpense.Editor.Fields
Imports G = TELRAREL.Common.DAL.Silos.TaxReturn_NonUSSelfEmploymentExpense.Fields.Grid_Columns


Namespace TaxReturn_NonUSSelfEmploymentExpense.Editor
Public Class Controller


    Public Sub New(config As Configuration)


        With config

            '' MAIN SCREEN CANCEL BUTTON
            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            ' "Add_Tax_SelfEmployment_NonUS" (MAIN SCREEN)
            AddHandler .Fields.Main_AddTaxSelfEmploymentExpense_NonUSButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXSELFEMPLOYMENTEXPENSE_NONUSBUTTON_Click

            '' GRID
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick


            ' This combo's SelectedValue is the same value DataBinder.Refresh_Grid passes as the
            ' second argument to the grid's list query.
            AddHandler .Fields.Main_TaxSelfEmploymentIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Main_TaxSelfEmploymentIDFilterComboBox_SelectedValueChanged


        End With

    End Sub

End Class
End Namespace
