' Connects each control on the timesheet list screen to its handler on the screen's BusinessLogic,
' so every click, selection change, key press and focus change ends up in that one object.
' Configuration.Initialise builds the Controller only after Fields, DataBinder and BusinessLogic
' exist, and only once per Configuration. Because of that guard, re-initialising a reused screen
' does not attach a second set of handlers.
Namespace Timesheet.List

	Public Class Controller

		''' <summary>
		''' No handler is removed here. A second Controller built for the same Configuration would
		''' attach every handler again, so each event would run twice.
		''' </summary>
		Public Sub New(config As Configuration)

			' Both .Fields and .BusinessLogic must already be set when this runs, because each
			' AddressOf binds its delegate to the BusinessLogic instance that exists at that
			' moment.
			With config

#Region "Buttons"

				AddHandler .Fields.AddTimesheetButton.Click, AddressOf .BusinessLogic.ADDTIMESHEETBUTTON_Click
				AddHandler .Fields.ExportReportButton.Click, AddressOf .BusinessLogic.ExportReportButton_Click
				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

				' The filter button, the clear button and the collapse and expand buttons all act
				' on the shared filter panel, not on the grid.
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

#End Region

#Region "Combos"

				AddHandler .Fields.TimesheetYearFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TimesheetYearFilterComboBox_SelectedValueChanged
				' Pressing Enter in any filter control takes the same path as clicking the filter
				' button, so a filter can be applied from the keyboard without leaving the
				' control.
				AddHandler .Fields.TimesheetYearFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.TeamMemberUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamMemberUIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.TeamMemberUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.TimesheetTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TimesheetTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.TimesheetTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				' The client filter is a text selector, not a combo box, so it reacts to
				' TextChanged and also has its own button handler.
				AddHandler .Fields.ClientIDFilterSelector.TextChanged, AddressOf .BusinessLogic.ClientIDFilterSelector_TextChanged
				AddHandler .Fields.ClientIDFilterSelector_Button.Click, AddressOf .BusinessLogic.ClientIDFilterSelector_Button_Click
				AddHandler .Fields.ClientIDFilterSelector.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.ProjectIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ProjectIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.TimesheetSubTypeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TimesheetSubTypeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.TimesheetSubTypeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.CostCentreIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.CostCentreIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.CostCentreIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.OfficeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OfficeIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.OfficeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
				' The date pickers also handle Leave as well as ValueChanged, so leaving the
				' picker gives BusinessLogic a second chance to handle the value.
				AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
				AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
				AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
				AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

#End Region

			End With
		End Sub
	End Class
End Namespace
