Namespace CCHTaxReturnExportLog.Details

  ''' <summary>
  ''' Routes control events to BusinessLogic. Configuration creates this only once, after Fields and
  ''' BusinessLogic, so each handler is attached once.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' The handlers are bound to the BusinessLogic instance that exists now. Configuration never
    ''' replaces it, so they stay current.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        ' Switching tabs is handed to BusinessLogic.TabChanged. Refresh itself loads only the grid
        ' of whichever tab is selected.
        AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.EventLog_CCHTaxReturnExportGrid.ButtonClick, AddressOf .BusinessLogic.EventLog_CCHTaxReturnExportGrid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        AddHandler .Fields.EventLog_CCHTaxReturnExportGrid.RowDoubleClick, AddressOf .BusinessLogic.EventLog_CCHTaxReturnExportGrid_RowDoubleClick
        ' The filter button and the Enter key in each of the four filters all call
        ' FilterButton_Click, so these paths behave the same.
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        ' The collapse and expand buttons sit in different layout columns. Each has its own
        ' handler.
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        ' Each filter's value change goes to its own handler. This includes changes made by code
        ' as well as typed ones.
        AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
        AddHandler .Fields.CCHExportStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CCHExportStatusIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
        AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
        ' The date pickers also report Leave separately from ValueChanged, so leaving a picker can
        ' be handled apart from editing its value.
        AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
        AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
        AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.CCHExportStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      End With
    End Sub
  End Class

End Namespace
