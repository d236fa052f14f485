' Connects the screen's tab, button, grid and filter events to the BusinessLogic handlers held by
' the shared Configuration, all inside the constructor; the class keeps no state of its own.
' Configuration.Initialise creates it once, after Fields and BusinessLogic exist, so each handler
' is attached once.
Namespace TaxReturnType.Details


Public Class Controller

#Region " Declare Variables "

#End Region

    ''' <summary>
    ''' The constructor reads config.Fields and config.BusinessLogic immediately, so both must be
    ''' set before it runs, which Configuration.Initialise ensures.
    ''' </summary>
    Sub New(config As Configuration)

        With config
            ' Tab switches go to BusinessLogic.TabChanged, the event-driven counterpart of the
            ' switch on the selected tab in Configuration.Refresh.
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

            ' Grid Tab
            AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
            AddHandler .Fields.TaxReturnTypeTaxPeriodSaveButton.Click, AddressOf .BusinessLogic.TaxReturnTypeTaxPeriodSaveButton_Click
            AddHandler .Fields.TaxReturnTypeIncomeTypeSaveButton.Click, AddressOf .BusinessLogic.TaxReturnTypeIncomeTypeSaveButton_Click
            ' All three cancel buttons share one handler, while each save button has its own.
            AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.TaxReturnTypeTaxPeriodCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
            AddHandler .Fields.TaxReturnTypeIncomeTypeCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click

            ' Only the main grid has a ButtonClick subscription; the other two grids get only
            ' GridChanged, Leave and RowClick.
            AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
            AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
            AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
            AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick

            AddHandler .Fields.TaxReturnTypeTaxPeriodGrid.GridChanged, AddressOf .BusinessLogic.TaxReturnTypeTaxPeriodGrid_GridChanged
            AddHandler .Fields.TaxReturnTypeTaxPeriodGrid.Leave, AddressOf .BusinessLogic.TaxReturnTypeTaxPeriodGrid_Leave
            AddHandler .Fields.TaxReturnTypeTaxPeriodGrid.RowClick, AddressOf .BusinessLogic.TaxReturnTypeTaxPeriodGrid_RowClick
            AddHandler .Fields.TaxReturnTypeIncomeTypeGrid.GridChanged, AddressOf .BusinessLogic.TaxReturnTypeIncomeTypeGrid_GridChanged
            AddHandler .Fields.TaxReturnTypeIncomeTypeGrid.Leave, AddressOf .BusinessLogic.TaxReturnTypeIncomeTypeGrid_Leave
            AddHandler .Fields.TaxReturnTypeIncomeTypeGrid.RowClick, AddressOf .BusinessLogic.TaxReturnTypeIncomeTypeGrid_RowClick

            ' Screen Tab Filters
            AddHandler .Fields.TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxReturnTypeTaxPeriod_TaxReturnTypeIDFilterComboBox_SelectedValueChanged

            ' The checkboxes use ToggleStateChanged and the combos use SelectedValueChanged. These
            ' also fire when Configuration.Refresh sets filter values while events are not
            ' suppressed.
            AddHandler .Fields.TaxReturnTypeTaxPeriod_IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.TaxReturnTypeTaxPeriod_IsActiveFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.TaxReturnTypeIncomeType_IsActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.TaxReturnTypeIncomeType_IsActiveFilterCheckBox_ToggleStateChanged
        End With

    End Sub

End Class

End Namespace
