' Connects this screen's tab, grid, button, filter text, combo and date controls to handler
' methods on the screen's BusinessLogic, so user events are processed there.
' Configuration.Initialise creates Fields and BusinessLogic before the Controller, and that order
' is needed because this code reaches both through the Configuration.
Option Strict On
Option Explicit On
Option Infer Off


#Region "Imports"

Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Layout.Tabs
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Grids

#End Region

Namespace CCHClientExportLog.Details

	Public Class Controller

#Region "Constructor"

		''' <summary>
		''' Initialise constructs the Controller only when none exists yet, which keeps each handler
		''' attached once rather than running twice per event.
		''' </summary>
		Public Sub New(ByVal config As Details.Configuration)

			With config

				' Tabs
				AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged

				' Grids

				AddHandler .Fields.Grid.ButtonClick, AddressOf .BusinessLogic.Grid_ButtonClick
				AddHandler .Fields.Grid.RowDoubleClick, AddressOf .BusinessLogic.Grid_RowDoubleClick

				AddHandler .Fields.EventLog_CCHClientExportGrid.ButtonClick, AddressOf .BusinessLogic.EventLog_CCHClientExportGrid_ButtonClick
				AddHandler .Fields.EventLog_CCHClientExportGrid.RowDoubleClick, AddressOf .BusinessLogic.EventLog_CCHClientExportGrid_RowDoubleClick

				' Buttons
				AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
				AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click

				' Configuration.SetContentPanelVisibility sets the Collapse button to AccessDenied
				' while the content panel is hidden, disabling it, and to FullAccess when the
				' content is shown.
				AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
				AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click


				'TextBox/DBSearchTextFilterTextBox
				AddHandler .Fields.DBSearchTextFilterTextBox.TextChanged, AddressOf .BusinessLogic.DBSearchTextFilterTextBox_TextChanged
				' Pressing Enter in a filter control runs the same handler as the Filter button,
				' so keyboard and mouse filtering follow one path.
				AddHandler .Fields.DBSearchTextFilterTextBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				'ComboBox/ClientExportStatusIDFilterComboBox
				AddHandler .Fields.ClientExportStatusIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ClientExportStatusIDFilterComboBox_SelectedValueChanged
				AddHandler .Fields.ClientExportStatusIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

				'DatePicker/DateFromFilterDatePicker
				AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
				' Each date picker reports both ValueChanged and Leave, so BusinessLogic gets
				' separate calls for an edit and for focus moving off the control.
				AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
				AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
				'DatePicker/DateToFilterDatePicker
				AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
				AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
				AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click

			End With

		End Sub

#End Region

	End Class

End Namespace
