Namespace ChangeLog.List

  ''' <summary>
  ''' Routes control events to BusinessLogic. Configuration creates this only once, after Fields and
  ''' BusinessLogic, so each handler is attached once.
  ''' </summary>
  Public Class Controller
    ''' <summary>
    ''' The handlers are bound to the BusinessLogic instance present at construction. A later
    ''' replacement of it would not receive these events.
    ''' </summary>
    Public Sub New(config As Configuration)
      With config
        AddHandler .Fields.EditTaxReturnButton.Click, AddressOf .BusinessLogic.EDITTAXRETURNBUTTON_Click
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        ' FilterButton_Click has seven sources: this button and the Enter key in each of the six
        ' filter controls below. Mouse and keyboard filtering therefore run the same handler.
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        AddHandler .Fields.TaxReturnIDFilterSelector_Button.Click, AddressOf .BusinessLogic.TaxReturnIDFilterSelector_Button_Click
        AddHandler .Fields.TaxReturnIDFilterSelector.TextChanged, AddressOf .BusinessLogic.TaxReturnIDFilterSelector_TextChanged
        AddHandler .Fields.ProcRootIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProcRootIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ChangeLogTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ChangeLogTypeIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.AddedByUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.AddedByUIDFilterComboBox_SelectedValueChanged
        ' Each date picker gets both a ValueChanged and a Leave handler, so its value is handled
        ' while it changes and again when focus moves away.
        AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
        AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
        AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
        AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
        ' In the Enter key handlers, the sender is the filter control that raised EnterKeyPressed,
        ' not the filter button.
        AddHandler .Fields.TaxReturnIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ProcRootIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ChangeLogTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.AddedByUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      End With
    End Sub
  End Class

End Namespace
