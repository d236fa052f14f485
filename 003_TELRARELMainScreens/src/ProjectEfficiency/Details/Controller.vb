' Connects the project-efficiency details screen's controls to their handlers. The constructor
' reads two members of the given Configuration: Fields, which supplies the tabs, buttons, grids,
' date pickers, check boxes and combo boxes, and BusinessLogic, which supplies a handler for each
' of their events. Once wired, every user action goes straight from a control to a BusinessLogic
' method, and the Controller keeps no reference or state of its own. Nothing here removes the
' handlers, so they stay attached for as long as the controls exist.
Namespace ProjectEfficiency.Details
Public Class Controller
    ''' <summary>
    ''' config.Fields, config.BusinessLogic and every control named below must be non-null when this
    ''' runs. If one is Nothing, a NullReferenceException stops the wiring partway and leaves the
    ''' earlier handlers attached. Building a second Controller from the same config adds every
    ''' handler again, so each event would then run its handler twice.
    ''' </summary>
    Sub New(ByVal config As Configuration)
        With config
            ' Switching tabs is routed to one TabChanged handler, which receives every tab change.
            AddHandler .Fields.Tabs.TabChanged, AddressOf .BusinessLogic.TabChanged
            ' Each of the four export buttons gets its own handler, one per grid: by team member,
            ' by client, by project and the plain ProjectEfficiency grid.
            AddHandler .Fields.ExportProjectEfficiency_ByTeamMemberButton.Click, AddressOf .BusinessLogic.ExportProjectEfficiency_ByTeamMemberButton_Click
            AddHandler .Fields.ExportProjectEfficiency_ByClientButton.Click, AddressOf .BusinessLogic.ExportProjectEfficiency_ByClientButton_Click
            AddHandler .Fields.ExportProjectEfficiency_ByProjectButton.Click, AddressOf .BusinessLogic.ExportProjectEfficiency_ByProjectButton_Click
            AddHandler .Fields.ExportProjectEfficiencyButton.Click, AddressOf .BusinessLogic.ExportProjectEfficiencyButton_Click
            ' Each of the four grids gets two subscriptions, ButtonClick and RowDoubleClick, and
            ' every grid has its own pair of handler methods rather than a shared one.
            AddHandler .Fields.ProjectEfficiency_ByTeamMemberGrid.ButtonClick, AddressOf .BusinessLogic.ProjectEfficiency_ByTeamMemberGrid_ButtonClick
            AddHandler .Fields.ProjectEfficiency_ByTeamMemberGrid.RowDoubleClick, AddressOf .BusinessLogic.ProjectEfficiency_ByTeamMemberGrid_RowDoubleClick
            AddHandler .Fields.ProjectEfficiency_ByClientGrid.ButtonClick, AddressOf .BusinessLogic.ProjectEfficiency_ByClientGrid_ButtonClick
            AddHandler .Fields.ProjectEfficiency_ByClientGrid.RowDoubleClick, AddressOf .BusinessLogic.ProjectEfficiency_ByClientGrid_RowDoubleClick
            AddHandler .Fields.ProjectEfficiency_ByProjectGrid.ButtonClick, AddressOf .BusinessLogic.ProjectEfficiency_ByProjectGrid_ButtonClick
            AddHandler .Fields.ProjectEfficiency_ByProjectGrid.RowDoubleClick, AddressOf .BusinessLogic.ProjectEfficiency_ByProjectGrid_RowDoubleClick
            AddHandler .Fields.ProjectEfficiencyGrid.ButtonClick, AddressOf .BusinessLogic.ProjectEfficiencyGrid_ButtonClick
            AddHandler .Fields.ProjectEfficiencyGrid.RowDoubleClick, AddressOf .BusinessLogic.ProjectEfficiencyGrid_RowDoubleClick
            ' The filter panel's four buttons apply, clear, collapse and expand the panel.
            ' FilterButton_Click is also the target of every EnterKeyPressed subscription below.
            AddHandler .Fields.FilterPanelFilterButton.Click, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.FilterPanelClearButton.Click, AddressOf .BusinessLogic.ClearFilterButton_Click
            AddHandler .Fields.FilterPanelCollapseButton.Click, AddressOf .BusinessLogic.CollapseFilterButton_Click
            AddHandler .Fields.FilterPanelExpandButton.Click, AddressOf .BusinessLogic.ExpandFilterButton_Click
            ' Each date picker has separate ValueChanged and Leave handlers. Its EnterKeyPressed
            ' event reuses FilterButton_Click, so pressing Enter in the picker runs the same
            ' handler as clicking the filter button.
            AddHandler .Fields.DateFromFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateFromFilterDatePicker_ValueChanged
            AddHandler .Fields.DateFromFilterDatePicker.Leave, AddressOf .BusinessLogic.DateFromFilterDatePicker_Leave
            AddHandler .Fields.DateFromFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.DateToFilterDatePicker.ValueChanged, AddressOf .BusinessLogic.DateToFilterDatePicker_ValueChanged
            AddHandler .Fields.DateToFilterDatePicker.Leave, AddressOf .BusinessLogic.DateToFilterDatePicker_Leave
            AddHandler .Fields.DateToFilterDatePicker.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The complete and not-complete check boxes each have their own ToggleStateChanged
            ' handler and no Enter-key wiring.
            AddHandler .Fields.IsCompleteFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsCompleteFilterCheckBox_ToggleStateChanged
            AddHandler .Fields.IsNotCompleteFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsNotCompleteFilterCheckBox_ToggleStateChanged
            ' The team member, location, office/service line and office combo boxes each get a
            ' SelectedValueChanged handler plus Enter-to-filter through FilterButton_Click.
            AddHandler .Fields.TeamMemberUIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.TeamMemberUIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.TeamMemberUIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.LocationIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.LocationIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.LocationIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.OfficeID_ServiceLineIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OfficeID_ServiceLineIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.OfficeID_ServiceLineIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            AddHandler .Fields.OfficeIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.OfficeIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.OfficeIDFilterComboBox.EnterKeyPressed, AddressOf .BusinessLogic.FilterButton_Click
            ' The active-team-member check box gets only a toggle handler, like the two completion
            ' check boxes.
            AddHandler .Fields.IsTeamMemberActiveFilterCheckBox.ToggleStateChanged, AddressOf .BusinessLogic.IsTeamMemberActiveFilterCheckBox_ToggleStateChanged
            ' The combo boxes prefixed with a grid's name get only SelectedValueChanged. Because
            ' they have no EnterKeyPressed subscription, pressing Enter in them does not reach
            ' FilterButton_Click through this wiring.
            AddHandler .Fields.ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProjectEfficiency_ByClient_ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectEfficiency_ByClient_ClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProjectEfficiency_ByProject_ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectEfficiency_ByProject_ClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProjectEfficiency_ByProject_ProjectIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectEfficiency_ByProject_ProjectIDFilterComboBox_SelectedValueChanged
            ' The last three combo boxes carry the plain ProjectEfficiency_ prefix and follow the
            ' same pattern: one SelectedValueChanged handler each and no Enter-key wiring.
            AddHandler .Fields.ProjectEfficiency_ClientIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectEfficiency_ClientIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProjectEfficiency_ProjectIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectEfficiency_ProjectIDFilterComboBox_SelectedValueChanged
            AddHandler .Fields.ProjectEfficiency_TeamRoleIDFilterComboBox.SelectedValueChanged, AddressOf .BusinessLogic.ProjectEfficiency_TeamRoleIDFilterComboBox_SelectedValueChanged
        End With
    End Sub
End Class
End Namespace
