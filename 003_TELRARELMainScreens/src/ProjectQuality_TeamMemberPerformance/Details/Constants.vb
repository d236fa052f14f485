' Keys for a details screen with three grid tabs, grouped by team member, grouped by team member
' role, and a report. Each tab has its grid and an export button; the two grouped grids each have
' an edit button and the report grid has an edit-project button.
Namespace ProjectQuality_TeamMemberPerformance.Details
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    ''' <summary>
    ''' Tab values equal their grids' values with the trailing Grid removed, for example
    ''' ProjectQuality_ByTeamMember and ProjectQuality_ByTeamMemberGrid.
    ''' </summary>
    Public Const TAB_PROJECTQUALITY_BYTEAMMEMBER As String = "ProjectQuality_ByTeamMember"

    '2021-08-05
    Public Const TAB_PROJECTQUALITY_BYTEAMMEMBERROLE As String = "ProjectQuality_ByTeamMemberRole"
    '2021-08-05

    Public Const TAB_PROJECTQUALITY_REPORT As String = "ProjectQuality_Report"

    Public Const PROJECTQUALITY_BYTEAMMEMBERGRID As String = "ProjectQuality_ByTeamMemberGrid"

    '2021-08-05
    Public Const PROJECTQUALITY_BYTEAMMEMBERROLEGRID As String = "ProjectQuality_ByTeamMemberRoleGrid"
    '2021-08-05

    Public Const PROJECTQUALITY_REPORTGRID As String = "ProjectQuality_ReportGrid"

    ''' <summary>
    ''' Export names do not all follow the tab names: the role export reads BYTEAMROLE and the
    ''' report export reads TEAMMEMBERBREAKDOWN.
    ''' </summary>
    Public Const EXPORTPROJECTQUALITY_BYTEAMMEMBERBUTTON As String = "EXPORTPROJECTQUALITY_BYTEAMMEMBERBUTTON"

    '2021-08-05
    Public Const EXPORTPROJECTQUALITY_BYTEAMROLEBUTTON As String = "EXPORTPROJECTQUALITY_BYTEAMROLEBUTTON"
    '2021-08-05

    Public Const EXPORTPROJECTQUALITY_TEAMMEMBERBREAKDOWNBUTTON As String = "EXPORTPROJECTQUALITY_TEAMMEMBERBREAKDOWNBUTTON"

    Public Const PROJECTQUALITY_BYTEAMMEMBERGRID_EDITPROJECTQUALITY_TEAMMEMBERPERFORMANCEBUTTON As String = "PROJECTQUALITY_BYTEAMMEMBERGRID_EDITPROJECTQUALITY_TEAMMEMBERPERFORMANCEBUTTON"

    '2021-08-05
    Public Const PROJECTQUALITY_BYTEAMMEMBERROLEGRID_EDITPROJECTQUALITY_TEAMMEMBERPERFORMANCEBUTTON As String = "PROJECTQUALITY_BYTEAMMEMBERROLEGRID_EDITPROJECTQUALITY_TEAMMEMBERPERFORMANCEBUTTON"
    '2021-08-05

    Public Const PROJECTQUALITY_REPORTGRID_EDITPROJECTBUTTON As String = "PROJECTQUALITY_REPORTGRID_EDITPROJECTBUTTON"

End Module
End Namespace
