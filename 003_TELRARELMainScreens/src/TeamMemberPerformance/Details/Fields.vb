' Holds references to the controls of a team member performance details screen: header labels, a
' filter panel, a tab strip with five tabs, filter combo boxes and date pickers, and seven result
' grids. Most controls come with a separate caption label property named with a "_Label" suffix.
' Only the three header labels are part of the IFields contract, so code that holds just the
' interface can reach nothing else. Every control property is an auto-property that stays Nothing
' until something assigns it, so callers must assign the controls before using them.
Imports RalnoRo.WinForms.Common
Imports RalnoRo.WinForms.Interfaces

Namespace TeamMemberPerformance.Details

Partial Public Class Fields
    Implements IFields

#Region "Private "

    ''' <summary>
    ''' Being ReadOnly, this can be assigned only in a constructor or initializer of this class and
    ''' cannot be replaced afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#End Region

#Region "Properties (VS designer may change it)"


    ' Header Panel
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelTitleLabel
    ''' <summary>
    ''' Like the title label above, this maps onto an IFields member, so interface-only callers can
    ''' set the subtitle and user info text.
    ''' </summary>
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements IFields.HeaderPanelUserInfoLabel

    ' Filters panel 
    Public Property FilterPanelClearButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' Unlike the header labels, the filter panel properties implement no IFields member and are
    ''' reachable only through the Fields type.
    ''' </summary>
    Public Property FilterPanelFilterButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Expanded and collapsed states each have their own label, and also their own button below,
    ''' rather than one control whose state toggles.
    ''' </summary>
    Public Property FilterPanelCollapsedFilterLabel As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FilterPanelCollapseButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property FilterPanelExpandButton As RalnoRo.WinForms.Controls.Buttons.Button
    ' Filter panel : validation
    Public Property Filter_ValidationLabel As RalnoRo.WinForms.Controls.Labels.Label

    ''' <summary>
    ''' Because this is Nullable, Nothing means no screen ID has been set, and reading .Value in
    ''' that case throws InvalidOperationException.
    ''' </summary>
    Public Property AppScreenID As System.Nullable(Of Integer)

    ' Tabstrip / Tab
    Public Property Tabs As RalnoRo.WinForms.Layout.Tabs.TabStrip

    ''' <summary>
    ''' These are separate from Tabs; each tab has a grid property below whose name shares its
    ''' prefix.
    ''' </summary>
    Public Property ProjectEfficiency_ByTeamMemberTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property ProjectEfficiencyTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property Project_DIRKPIPerformanceByTeamMemberSummaryTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property ProjectQuality_ByTeamMemberTab As RalnoRo.WinForms.Layout.Tabs.Tab
    Public Property ProjectQuality_ReportTab As RalnoRo.WinForms.Layout.Tabs.Tab
    '' Tab toolbars buttons
    Public Property ProjectQuality_Report_ExportProjectQuality_BreakdownButton As RalnoRo.WinForms.Controls.Buttons.Button

    ' Filters panel
    Public Property TeamMemberUIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    ''' <summary>
    ''' Each filter control's caption is its own Label, so hiding or moving a filter means handling
    ''' both properties.
    ''' </summary>
    Public Property TeamMemberUIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property DateFromFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property DateFromFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property DateToFilterDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property DateToFilterDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label

    ' ProjectEfficiency_ByTeamMember
    Public Property ProjectEfficiency_ByTeamMember_IsTeamMemberActiveFilter As Boolean
    '' Filters panel
    Public Property ProjectEfficiency_ClientIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProjectEfficiency_ClientIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ProjectEfficiency_ProjectIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProjectEfficiency_ProjectIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ProjectEfficiency_TeamRoleIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProjectEfficiency_TeamRoleIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    '' ProjectQuality_Report
    '' Filters components
    Public Property ProjectQuality_Report_TeamRoleIDFilterComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property ProjectQuality_Report_TeamRoleIDFilterComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

    ' Controls

    ' Grids
    Public Property ProjectEfficiency_ByTeamMemberGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property ProjectEfficiency_ByTeamMemberGrid_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' No tab property here shares this grid's TimesheetKPI prefix, unlike the other grids.
    ''' </summary>
    Public Property TimesheetKPI_SummaryGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property TimesheetKPI_SummaryGrid_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ProjectEfficiencyGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property ProjectEfficiencyGrid_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property Project_DIRKPIPerformanceByTeamMemberSummaryGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property Project_DIRKPIPerformanceByTeamMemberSummaryGrid_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ProjectQuality_ByTeamMemberGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property ProjectQuality_ByTeamMemberGrid_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' The ProjectQuality_ByTeamMember prefix is shared by this grid and the one above, so one
    ''' tab's prefix matches two grids.
    ''' </summary>
    Public Property ProjectQuality_ByTeamMemberRoleGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property ProjectQuality_ByTeamMemberRoleGrid_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ProjectQuality_ReportGrid As RalnoRo.WinForms.Controls.Grids.Grid
    Public Property ProjectQuality_ReportGrid_Label As RalnoRo.WinForms.Controls.Labels.Label

#End Region

End Class

End Namespace
