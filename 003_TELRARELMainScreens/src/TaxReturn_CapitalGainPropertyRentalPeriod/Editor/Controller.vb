' Connects the editor's controls to the handlers on the configuration's business-logic object, so
' clicks on Cancel, the add button and the grid, grid double-clicks and filter changes all reach
' that object. It runs once, when the controller is constructed.
Namespace TaxReturn_CapitalGainPropertyRentalPeriod.Editor
    Public Class Controller
        Sub New(ByVal config As Configuration)

            With config

                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click 'MAIN_CANCELBUTTON

                AddHandler .Fields.Main_AddTaxCapitalGainPropertyRentalPeriodButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXCAPITALGAINPROPERTYRENTALPERIODBUTTON_Click 'MAIN_ADDTAXCGPPROPERTYRENTALPERIODBUTTON

                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick

                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

                ' DataBinder raises WFSV.IsSuppressEvents while it fills this combo box, then
                ' selects a first item once events are allowed again.
                AddHandler .Fields.Main_TaxCapitalGainPropertyIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Main_TaxCapitalGainPropertyIDFilterComboBox_SelectedValueChanged

            End With

        End Sub
    End Class

End Namespace
