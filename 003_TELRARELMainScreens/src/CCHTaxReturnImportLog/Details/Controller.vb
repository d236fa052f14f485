Namespace CCHTaxReturnImportLog.Details

  ''' <summary>
  ''' Routes control events to BusinessLogic. Configuration creates this only once, after Fields and
  ''' BusinessLogic, so each handler is attached once.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' Each AddHandler adds one more subscription. A second Controller built for the same Fields
    ''' would run every handler twice per event.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
        AddHandler .Fields.CCHTaxReturnImportButton.Click, AddressOf .BusinessLogic.CCHTaxReturnImportButton_Click
        AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
        ' Only the import log grid reports GridChanged, RowClick and Leave. The event log grid
        ' gets button clicks and double clicks only.
        AddHandler .Fields.Grid.GridChanged, AddressOf .BusinessLogic.Grid_GridChanged
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.EventLog_CCHTaxReturnImportGrid.ButtonClick, AddressOf .BusinessLogic.EventLog_CCHTaxReturnImportGrid_ButtonClick
        AddHandler .Fields.Grid.RowClick, AddressOf .BusinessLogic.Grid_RowClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        AddHandler .Fields.EventLog_CCHTaxReturnImportGrid.RowDoubleClick, AddressOf .BusinessLogic.EventLog_CCHTaxReturnImportGrid_RowDoubleClick
        ' The Filter button and the Enter key in the status, date and search filters all reach
        ' FilterButton_Click, so both paths filter the same way. The suppressed check box has no
        ' Enter binding.
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        AddHandler .Fields.CCHImportStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CCHImportStatusIDFilterComboBox_SelectedValueChanged
        ' Date pickers raise both ValueChanged while editing and Leave when focus moves away, each
        ' with its own handler.
        AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
        AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
        AddHandler .Fields.IsSuppressedFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsSuppressedFilterCheckBox_ToggleStateChanged
        ' Search text reports each TextChanged; filtering itself waits for the Filter button or
        ' Enter.
        AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
        AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
        AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
        AddHandler .Fields.GridSaveButton.Click, AddressOf .BusinessLogic.GridSaveButton_Click
        ' The grid's cancel button is handled by CancelButton_Click, not a Grid-prefixed handler.
        AddHandler .Fields.GridCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
        AddHandler .Fields.Grid.Leave, AddressOf .BusinessLogic.Grid_Leave
        AddHandler .Fields.CCHImportStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      End With
    End Sub
  End Class

End Namespace
