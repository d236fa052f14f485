' Connects the screen's controls to BusinessLogic. One constructor subscribes tab changes, export
' buttons, grid button clicks and row double-clicks, filter panel buttons and filter value changes
' to matching handlers. It reads config.Fields and config.BusinessLogic, so both must exist before
' a Controller is built, which Initialise in Configuration arranges. No handler is ever removed,
' and Configuration builds at most one Controller, so each handler is wired once per screen.
Namespace ProjectQuality_TeamMemberPerformance.Details
    Public Class Controller

#Region "Constructors"
        ''' <summary>
        ''' The Controller keeps no fields of its own; the subscriptions live on the field controls
        ''' themselves.
        ''' </summary>
        Public Sub New(ByVal config As Configuration)
            With config

                AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
                AddHandler .Fields.ExportProjectQuality_ByTeamMemberButton.Click, AddressOf .BusinessLogic.ExportProjectQuality_ByTeamMemberButton_Click
                AddHandler .Fields.ExportProjectQuality_ByTeamRoleButton.Click, AddressOf .BusinessLogic.ExportProjectQuality_ByTeamRoleButton_Click
                AddHandler .Fields.ExportProjectQuality_TeamMemberBreakdownButton.Click, AddressOf .BusinessLogic.ExportProjectQuality_TeamMemberBreakdownButton_Click
                ' Each of the three grids sends ButtonClick and RowDoubleClick to its own pair of
                ' handlers.
                AddHandler .Fields.ProjectQuality_ByTeamMemberGrid.ButtonClick, AddressOf .BusinessLogic.ProjectQuality_ByTeamMemberGrid_ButtonClick
                AddHandler .Fields.ProjectQuality_ByTeamMemberGrid.RowDoubleClick, AddressOf .BusinessLogic.ProjectQuality_ByTeamMemberGrid_RowDoubleClick
                AddHandler .Fields.ProjectQuality_ByTeamMemberRoleGrid.ButtonClick, AddressOf .BusinessLogic.ProjectQuality_ByTeamMemberRoleGrid_ButtonClick
                AddHandler .Fields.ProjectQuality_ByTeamMemberRoleGrid.RowDoubleClick, AddressOf .BusinessLogic.ProjectQuality_ByTeamMemberRoleGrid_RowDoubleClick
                AddHandler .Fields.ProjectQuality_ReportGrid.ButtonClick, AddressOf .BusinessLogic.ProjectQuality_ReportGrid_ButtonClick
                AddHandler .Fields.ProjectQuality_ReportGrid.RowDoubleClick, AddressOf .BusinessLogic.ProjectQuality_ReportGrid_RowDoubleClick
                ' The Filter, Clear, Collapse and Expand buttons of the filter panel each have one
                ' handler.
                AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
                AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
                AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click

                ' Both date pickers report Leave as well as ValueChanged, each to its own handler.
                AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
                AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
                ' Pressing Enter in either date picker or in any of the four main filter combo
                ' boxes runs FilterButton_Click, the same handler as the Filter button.
                AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
                AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
                AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.TeamMemberUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamMemberUIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.TeamMemberUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.JobTitleGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.JobTitleGroupIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.JobTitleGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.ParentUserGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ParentUserGroupIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ParentUserGroupIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
                ' The two tab-specific team role combo boxes wire only SelectedValueChanged, so
                ' pressing Enter in them does not start filtering through this class.
                AddHandler .Fields.ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox_SelectedValueChanged
                AddHandler .Fields.ProjectQuality_Report_TeamRoleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectQuality_Report_TeamRoleIDFilterComboBox_SelectedValueChanged
            End With
        End Sub

#End Region

    End Class
End Namespace
