' Keys for a details screen with five tabs, seven grids and two buttons; grid and tab values are
' mixed case, while button values are upper case and start with the uppercased grid or tab value
' they belong to.
Namespace TeamMemberPerformance.Details

Module Constants 'Global to the Form

    Public Const FILTER_DATA As String = "FILTER_DATA"

    ''' <summary>
    ''' Tab values never end in "Grid", while each grid value below does, so tab keys and grid keys
    ''' stay distinct by value.
    ''' </summary>
    Public Const TAB_PROJECTEFFICIENCY_BYTEAMMEMBER As String = "ProjectEfficiency_ByTeamMember"
    Public Const TAB_PROJECTEFFICIENCY As String = "ProjectEfficiency"
    Public Const TAB_PROJECT_DIRKPIPERFORMANCEBYTEAMMEMBERSUMMARY As String = "Project_DIRKPIPerformanceByTeamMemberSummary"
    Public Const TAB_PROJECTQUALITY_BYTEAMMEMBER As String = "ProjectQuality_ByTeamMember"
    Public Const TAB_PROJECTQUALITY_REPORT As String = "ProjectQuality_Report"

    Public Const PROJECTEFFICIENCY_BYTEAMMEMBERGRID As String = "ProjectEfficiency_ByTeamMemberGrid"
    ''' <summary>
    ''' Uses the same text as TIMESHEETKPI_SUMMARYGRID in the TimesheetKPI.Details module, but the
    ''' two constants live in separate namespaces.
    ''' </summary>
    Public Const TIMESHEETKPI_SUMMARYGRID As String = "TimesheetKPI_SummaryGrid"
    Public Const PROJECTEFFICIENCYGRID As String = "ProjectEfficiencyGrid"
    Public Const PROJECT_DIRKPIPERFORMANCEBYTEAMMEMBERSUMMARYGRID As String = "Project_DIRKPIPerformanceByTeamMemberSummaryGrid"
    Public Const PROJECTQUALITY_BYTEAMMEMBERGRID As String = "ProjectQuality_ByTeamMemberGrid"
    ''' <summary>
    ''' Holds the only grid value that a button key below is built from.
    ''' </summary>
    Public Const PROJECTQUALITY_BYTEAMMEMBERROLEGRID As String = "ProjectQuality_ByTeamMemberRoleGrid"
    Public Const PROJECTQUALITY_REPORTGRID As String = "ProjectQuality_ReportGrid"

    ''' <summary>
    ''' Starts with the uppercased PROJECTQUALITY_BYTEAMMEMBERROLEGRID value:
    ''' "ProjectQuality_ByTeamMemberRoleGrid" becomes PROJECTQUALITY_BYTEAMMEMBERROLEGRID_.
    ''' </summary>
    Public Const PROJECTQUALITY_BYTEAMMEMBERROLEGRID_EDITTEAMMEMBERPERFORMANCEBUTTON As String = "PROJECTQUALITY_BYTEAMMEMBERROLEGRID_EDITTEAMMEMBERPERFORMANCEBUTTON"
    ''' <summary>
    ''' Prefixed by the uppercased TAB_PROJECTQUALITY_REPORT value "ProjectQuality_Report", a tab
    ''' rather than a grid.
    ''' </summary>
    Public Const PROJECTQUALITY_REPORT_EXPORTPROJECTQUALITY_BREAKDOWNBUTTON As String = "PROJECTQUALITY_REPORT_EXPORTPROJECTQUALITY_BREAKDOWNBUTTON"


End Module
End Namespace
