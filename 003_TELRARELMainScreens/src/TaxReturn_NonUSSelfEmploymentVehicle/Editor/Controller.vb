' Connects the editor's controls to its business logic: the constructor subscribes the
' configuration's BusinessLogic handlers to the cancel and add buttons, the grid's button click
' and row double-click, and the filter combo box's value change.
Namespace TaxReturn_NonUSSelfEmploymentVehicle.Editor

    Public Class Controller

        ''' <summary>
        ''' Handlers are only added, never removed, so building a second Controller over the same
        ''' configuration would make each event run its handler twice.
        ''' </summary>
        Public Sub New(config As Configuration)
            With config
                AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
                AddHandler .Fields.Main_AddTaxSelfEmploymentVehicle_NonUSButton.Click, AddressOf .BusinessLogic.MAIN_ADDTAXSELFEMPLOYMENTVEHICLE_NONUSBUTTON_Click
                AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
                AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
                AddHandler .Fields.Main_TaxSelfEmploymentIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Main_TaxSelfEmploymentIDFilterComboBox_SelectedValueChanged
            End With
        End Sub

    End Class

End Namespace
