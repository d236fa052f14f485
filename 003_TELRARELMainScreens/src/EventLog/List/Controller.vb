Namespace EventLog.List

  ''' <summary>
  ''' The controller does only event wiring at construction and keeps no reference afterwards;
  ''' Initialise builds it at most once per Configuration, so each handler is attached once.
  ''' </summary>
  Public Class Controller
    Public Sub New(config As Configuration)
      With config
        ' Grid button clicks and row double-clicks both go to BusinessLogic.
        AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
        AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick
        ' The four filter-panel buttons each get their own handler.
        AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
        AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
        AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
        ' The date picker has two handlers, one for a value change and one for leaving the
        ' control.
        AddHandler .Fields.EventDateFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.EventDateFilterDatePicker_ValueChanged
        AddHandler .Fields.EventDateFilterDatePicker.Leave, AddressOf .BusinessLogic.EventDateFilterDatePicker_Leave
        ' Each filter combo box has its own selection handler, so a change to one filter does not
        ' run another's handler.
        AddHandler .Fields.FilterEventStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.FilterEventStatusIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.SchedulerIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SchedulerIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.ScheduleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ScheduleIDFilterComboBox_SelectedValueChanged
        AddHandler .Fields.JobIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobIDFilterComboBox_SelectedValueChanged
        ' The check box reacts to a toggle, and it is the one filter with no Enter-key wiring
        ' below.
        AddHandler .Fields.IsScheduledFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsScheduledFilterCheckBox_ToggleStateChanged
        ' TextChanged fires on every edit, so this handler runs once per keystroke.
        AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
        ' Enter in a filter runs the same handler as the Filter button.
        AddHandler .Fields.EventDateFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        ' Pressing Enter in each combo box and in the search box runs the filter.
        AddHandler .Fields.FilterEventStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.SchedulerIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.ScheduleIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.JobIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
        AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
      End With
    End Sub
  End Class

End Namespace
