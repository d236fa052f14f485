' Wires the dialog's cancel and add buttons, the grid's button and double-click events, and the
' filter combo box to their BusinessLogic handlers.
Namespace TaxReturn_USSelfEmploymentVehicle.Editor
Public Class Controller

    ''' <summary>
    ''' Needs config.Fields and config.BusinessLogic to be built already, which Initialise ensures.
    ''' </summary>
    Public Sub New(ByVal config As Configuration)
        With config

            AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            AddHandler .Fields.Main_AddTaxSelfEmploymentVehicle_USButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXSELFEMPLOYMENTVEHICLE_USBUTTON_Click
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
            AddHandler .Fields.Main_TaxSelfEmploymentIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Main_TaxSelfEmploymentIDFilterComboBox_SelectedValueChanged

        End With
    End Sub
End Class

End Namespace
