' Connects the screen's controls to their BusinessLogic handlers, all in the constructor. Every
' event from the tabs, export buttons, grids, filter panel buttons and filter controls is routed
' to a handler method on the Configuration's BusinessLogic. The constructor reads config.Fields
' and config.BusinessLogic, so both must exist before it runs, which Initialise ensures by
' creating them first. No handler is removed in the code shown, so each Controller adds one
' lasting set of subscriptions.
Imports RalnoRo.WinForms.Base

Namespace Project_DIHKPIPerformance.Details
	Public Class Controller
		Sub New(ByVal config As Configuration)

			With config
				' Tab switches go to BusinessLogic.TabChanged, which is separate from the tab
				' handling done in Configuration.Refresh.
				AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

				' Each tab has its own export button and its own handler.
				AddHandler .Fields.ExportProject_DIHKPIPerformanceSummaryButton.Click, AddressOf .BusinessLogic.ExportProject_DIHKPIPerformanceSummaryButton_Click
				AddHandler .Fields.ExportProject_DIHKPIPerformanceByComplexitySummaryButton.Click, AddressOf .BusinessLogic.ExportProject_DIHKPIPerformanceByComplexitySummaryButton_Click
				AddHandler .Fields.ExportProject_DIHKPIPerformanceButton.Click, AddressOf .BusinessLogic.ExportProject_DIHKPIPerformanceButton_Click

				' Every grid sends ButtonClick and RowDoubleClick to handlers specific to that
				' grid.
				AddHandler .Fields.Project_DIHKPIPerformanceSummaryGrid.ButtonClick, AddressOf .BusinessLogic.Project_DIHKPIPerformanceSummaryGrid_ButtonClick
				AddHandler .Fields.Project_DIHKPIPerformanceSummaryGrid.RowDoubleClick, AddressOf .BusinessLogic.Project_DIHKPIPerformanceSummaryGrid_RowDoubleClick

				AddHandler .Fields.Project_DIHKPIPerformanceByComplexitySummaryGrid.ButtonClick, AddressOf .BusinessLogic.Project_DIHKPIPerformanceByComplexitySummaryGrid_ButtonClick
				AddHandler .Fields.Project_DIHKPIPerformanceByComplexitySummaryGrid.RowDoubleClick, AddressOf .BusinessLogic.Project_DIHKPIPerformanceByComplexitySummaryGrid_RowDoubleClick

				AddHandler .Fields.Project_DIHKPIPerformanceGrid.ButtonClick, AddressOf .BusinessLogic.Project_DIHKPIPerformanceGrid_ButtonClick
				AddHandler .Fields.Project_DIHKPIPerformanceGrid.RowDoubleClick, AddressOf .BusinessLogic.Project_DIHKPIPerformanceGrid_RowDoubleClick

				' The four filter panel buttons for filter, clear, collapse and expand each have a
				' single handler.
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

				' Both date pickers handle ValueChanged and Leave. Pressing Enter in either picker
				' runs the same FilterButton_Click as the Filter button.
				AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
				AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
				AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
				AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
				AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				' Enter in any of the four main combo boxes also runs FilterButton_Click.
				AddHandler .Fields.ProjectComplexityIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectComplexityIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ProjectComplexityIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.OfficeID_ServiceLineIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OfficeID_ServiceLineIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.OfficeID_ServiceLineIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.OfficeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OfficeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.OfficeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.WorkflowTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.WorkflowTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.WorkflowTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				' The checkbox and the two tab status combo boxes get only change handlers;
				' pressing Enter in them is not wired to filtering.
				AddHandler .Fields.HasNoParentProjectFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.HasNoParentProjectFilterCheckBox_ToggleStateChanged
				AddHandler .Fields.Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox_SelectedValueChanged

			End With

		End Sub

	End Class
End Namespace
