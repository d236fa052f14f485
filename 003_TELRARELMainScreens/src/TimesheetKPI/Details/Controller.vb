Namespace TimesheetKPI.Details
    ''' <summary>
    ''' Connects control events to BusinessLogic handlers. Configuration builds it once per
    ''' instance, so each handler is attached once.
    ''' </summary>
    Public Class Controller
        ''' <summary>
        ''' Needs config.Fields and config.BusinessLogic to be built already, or the AddHandler
        ''' lines fail.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            ' Each AddressOf reads config.BusinessLogic once, here, so the delegates stay bound to
            ' that instance even if the property later points elsewhere; AddHandler does not check
            ' for duplicates, so a second Controller on the same config would make each event call
            ' its handler twice.
            With config
                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
                ' The export buttons for the summary grid and the detail grid go to separate
                ' handlers.
                AddHandler .Fields.ExportTimesheetKPI_SummaryButton.Click, AddressOf .BusinessLogic.ExportTimesheetKPI_SummaryButton_Click
                AddHandler .Fields.ExportTimesheetKPIButton.Click, AddressOf .BusinessLogic.ExportTimesheetKPIButton_Click
                ' Both grids get a ButtonClick and a RowDoubleClick handler, and the summary
                ' grid's pair and the detail grid's pair are distinct methods, so a change to one
                ' grid's behaviour does not touch the other.
                AddHandler .Fields.TimesheetKPI_SummaryGrid.ButtonClick, AddressOf .BusinessLogic.TimesheetKPI_SummaryGrid_ButtonClick
                AddHandler .Fields.TimesheetKPI_SummaryGrid.RowDoubleClick, AddressOf .BusinessLogic.TimesheetKPI_SummaryGrid_RowDoubleClick
                AddHandler .Fields.TimesheetKPIGrid.ButtonClick, AddressOf .BusinessLogic.TimesheetKPIGrid_ButtonClick
                AddHandler .Fields.TimesheetKPIGrid.RowDoubleClick, AddressOf .BusinessLogic.TimesheetKPIGrid_RowDoubleClick
                ' The filter and clear buttons go to different handlers; FilterButton_Click is the
                ' only target in this constructor that is attached to more than one event.
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                ' Collapse and expand are two separate buttons with their own handlers rather than
                ' one toggle.
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
                ' Each date picker has both ValueChanged and Leave wired, so changing a date and
                ' then moving focus away can reach two handlers in turn.
                AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
                AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
                ' Pressing Enter in any filter control runs the same handler as the filter button.
                AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
                AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
                AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The combo boxes get only SelectedValueChanged and the Enter binding, with no
                ' Leave handler, unlike the date pickers.
                AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.TeamMemberUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamMemberUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.TeamMemberUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.JobTitleGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobTitleGroupIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.JobTitleGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ParentUserGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ParentUserGroupIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ParentUserGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The missing-hours check box is the only filter control with no EnterKeyPressed
                ' binding, so toggling it reaches only its own handler.
                AddHandler .Fields.TimesheetKPI_IsMissingHoursFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.TimesheetKPI_IsMissingHoursFilterCheckBox_ToggleStateChanged
            End With
        End Sub
    End Class
End Namespace
