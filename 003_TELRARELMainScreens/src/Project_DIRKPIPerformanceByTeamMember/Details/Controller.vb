' Connects the screen's controls to their BusinessLogic handlers in one constructor and keeps no
' state of its own. It reads Fields and BusinessLogic through the Configuration accessors, so it
' must be created after both exist, as Initialise does. Each new Controller adds its handlers
' again.
Imports RalnoRo.WinForms.Extensions
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Constants
Imports RalnoRo.WinForms.Comparers
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Base.App
Imports RalnoRo.WinForms.Helpers

Namespace Project_DIRKPIPerformanceByTeamMember.Details
Public Class Controller
    Public Sub New(ByVal config As Configuration)
        With config
            ' Switching tabs goes to BusinessLogic, which decides what to reload for the new tab.
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

            ' Each tab has its own export button and handler.
            AddHandler .Fields.ExportProject_DIRKPIPerformanceByTeamMemberSummaryButton.Click, AddressOf .BusinessLogic.ExportProject_DIRKPIPerformanceByTeamMemberSummaryButton_Click
            AddHandler .Fields.ExportProject_DIRKPIPerformanceByTeamMemberButton.Click, AddressOf .BusinessLogic.ExportProject_DIRKPIPerformanceByTeamMemberButton_Click

            ' Both grids get button-click and row double-click handlers, one pair per grid.
            AddHandler .Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.ButtonClick, AddressOf .BusinessLogic.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_ButtonClick
            AddHandler .Fields.Project_DIRKPIPerformanceByTeamMemberSummaryGrid.RowDoubleClick, AddressOf .BusinessLogic.Project_DIRKPIPerformanceByTeamMemberSummaryGrid_RowDoubleClick
            AddHandler .Fields.Project_DIRKPIPerformanceByTeamMemberGrid.ButtonClick, AddressOf .BusinessLogic.Project_DIRKPIPerformanceByTeamMemberGrid_ButtonClick
            AddHandler .Fields.Project_DIRKPIPerformanceByTeamMemberGrid.RowDoubleClick, AddressOf .BusinessLogic.Project_DIRKPIPerformanceByTeamMemberGrid_RowDoubleClick

            ' The four filter panel buttons each map to their own handler: apply, clear, collapse
            ' and expand.
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

            ' Each date picker reports value changes and focus loss separately, so a typed date
            ' can be handled when the user leaves the field as well as when its value changes.
            AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
            AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
            ' Pressing Enter in any date picker or main combo box calls the same
            ' FilterButton_Click as the filter button, so Enter applies the filters.
            AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
            AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
            AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.TeamRoleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamRoleIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.TeamRoleIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.TeamMemberUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamMemberUIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.TeamMemberUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.JobTitleGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobTitleGroupIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.JobTitleGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.ParentUserGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ParentUserGroupIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ParentUserGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.OfficeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OfficeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.OfficeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.WorkflowTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.WorkflowTypeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.WorkflowTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The two check boxes react only to toggling; they have no Enter shortcut.
            AddHandler .Fields.HasNoParentProjectFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasNoParentProjectFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsTeamMemberActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsTeamMemberActiveFilterCheckBox_ToggleStateChanged
            ' The team-member tab's own status filter reacts only to selection changes and has no
            ' Enter shortcut.
            AddHandler .Fields.Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox_SelectedValueChanged
        End With
    End Sub
End Class
End Namespace
