' Keys for a details screen holding four efficiency grids, each on its own tab, with an export
' button and an edit button per grid, plus an edit-project button on the last grid. All four sets
' run in the same order: by team member, by client, by project, then the ungrouped one.
Namespace ProjectEfficiency.Details
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    ''' <summary>
    ''' Each tab value equals its grid's value with the trailing Grid removed.
    ''' </summary>
    Public Const TAB_PROJECTEFFICIENCY_BYTEAMMEMBER As String = "ProjectEfficiency_ByTeamMember"
    Public Const TAB_PROJECTEFFICIENCY_BYCLIENT As String = "ProjectEfficiency_ByClient"
    Public Const TAB_PROJECTEFFICIENCY_BYPROJECT As String = "ProjectEfficiency_ByProject"
    Public Const TAB_PROJECTEFFICIENCY As String = "ProjectEfficiency"

    Public Const PROJECTEFFICIENCY_BYTEAMMEMBERGRID As String = "ProjectEfficiency_ByTeamMemberGrid"
    Public Const PROJECTEFFICIENCY_BYCLIENTGRID As String = "ProjectEfficiency_ByClientGrid"
    Public Const PROJECTEFFICIENCY_BYPROJECTGRID As String = "ProjectEfficiency_ByProjectGrid"
    Public Const PROJECTEFFICIENCYGRID As String = "ProjectEfficiencyGrid"

    Public Const EXPORTPROJECTEFFICIENCY_BYTEAMMEMBERBUTTON As String = "EXPORTPROJECTEFFICIENCY_BYTEAMMEMBERBUTTON"
    Public Const EXPORTPROJECTEFFICIENCY_BYCLIENTBUTTON As String = "EXPORTPROJECTEFFICIENCY_BYCLIENTBUTTON"
    Public Const EXPORTPROJECTEFFICIENCY_BYPROJECTBUTTON As String = "EXPORTPROJECTEFFICIENCY_BYPROJECTBUTTON"
    Public Const EXPORTPROJECTEFFICIENCYBUTTON As String = "EXPORTPROJECTEFFICIENCYBUTTON"

    ''' <summary>
    ''' Each edit button's name starts with its grid's upper-cased value, so
    ''' ProjectEfficiency_ByClientGrid gives the prefix PROJECTEFFICIENCY_BYCLIENTGRID_.
    ''' </summary>
    Public Const PROJECTEFFICIENCY_BYTEAMMEMBERGRID_EDITPROJECTEFFICIENCYBUTTON As String = "PROJECTEFFICIENCY_BYTEAMMEMBERGRID_EDITPROJECTEFFICIENCYBUTTON"
    Public Const PROJECTEFFICIENCY_BYCLIENTGRID_EDITPROJECTEFFICIENCYBUTTON As String = "PROJECTEFFICIENCY_BYCLIENTGRID_EDITPROJECTEFFICIENCYBUTTON"
    Public Const PROJECTEFFICIENCY_BYPROJECTGRID_EDITPROJECTEFFICIENCYBUTTON As String = "PROJECTEFFICIENCY_BYPROJECTGRID_EDITPROJECTEFFICIENCYBUTTON"
    Public Const PROJECTEFFICIENCYGRID_EDITPROJECTEFFICIENCYBUTTON As String = "PROJECTEFFICIENCYGRID_EDITPROJECTEFFICIENCYBUTTON"

    ''' <summary>
    ''' Only the plain ProjectEfficiencyGrid has a second, edit-project button.
    ''' </summary>
    Public Const PROJECTEFFICIENCYGRID_EDITPROJECTBUTTON As String = "PROJECTEFFICIENCYGRID_EDITPROJECTBUTTON"
End Module
End Namespace
