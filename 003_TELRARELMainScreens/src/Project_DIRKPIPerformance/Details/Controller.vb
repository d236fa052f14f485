' Connects the screen's control events to handler methods on the configuration's BusinessLogic.
' The constructor reads config.Fields and config.BusinessLogic, so both must exist before it runs.
' Configuration.Initialise builds it only when none exists, so the handlers are not attached
' twice. The Enter key on both date pickers and on the team role, office and workflow type combo
' boxes runs FilterButton_Click, the same handler as the Filter button.
Namespace Project_DIRKPIPerformance.Details

#Region " Controller "
	Public Class Controller

		Sub New(ByVal config As Configuration)
			With config
				' Tab changes go to BusinessLogic, while Configuration.Refresh chooses which grids
				' to refresh from the selected tab.
				AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

				AddHandler .Fields.ExportProject_DIRKPIPerformanceSummaryButton.Click, AddressOf .BusinessLogic.ExportProject_DIRKPIPerformanceSummaryButton_Click
				AddHandler .Fields.ExportProject_DIRKPIPerformanceButton.Click, AddressOf .BusinessLogic.ExportProject_DIRKPIPerformanceButton_Click

				' Each grid sends both its button clicks and its row double clicks to its own pair
				' of handlers.
				AddHandler .Fields.Project_DIRKPIPerformanceSummaryGrid.ButtonClick, AddressOf .BusinessLogic.Project_DIRKPIPerformanceSummaryGrid_ButtonClick
				AddHandler .Fields.Project_DIRKPIPerformanceSummaryGrid.RowDoubleClick, AddressOf .BusinessLogic.Project_DIRKPIPerformanceSummaryGrid_RowDoubleClick

				AddHandler .Fields.Project_DIRKPIPerformanceGrid.ButtonClick, AddressOf .BusinessLogic.Project_DIRKPIPerformanceGrid_ButtonClick
				AddHandler .Fields.Project_DIRKPIPerformanceGrid.RowDoubleClick, AddressOf .BusinessLogic.Project_DIRKPIPerformanceGrid_RowDoubleClick

				' The panel's Filter, Clear, Collapse and Expand buttons each have one handler.
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

				AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
				' Leaving a date picker has its own handler, separate from ValueChanged.
				AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
				AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
				AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
				AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.TeamRoleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamRoleIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.TeamRoleIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.OfficeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OfficeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.OfficeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.WorkflowTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.WorkflowTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.WorkflowTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				' The checkbox and the report status combo box have no Enter key handler, so Enter
				' in them does not run the filter.
				AddHandler .Fields.HasNoParentProjectFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasNoParentProjectFilterCheckBox_ToggleStateChanged
				AddHandler .Fields.Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox_SelectedValueChanged

			End With
		End Sub

	End Class
#End Region

End Namespace
