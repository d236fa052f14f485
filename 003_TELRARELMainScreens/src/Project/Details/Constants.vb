' Declares the string keys for a details screen with a Main tab and several grid tabs, along with
' each grid's key, the screen-level buttons, and the buttons tied to a tab or grid. Every value is
' a compile-time constant, so Visual Basic copies it into each caller, and changing one requires
' rebuilding the callers. Button values repeat their constant names, while tab and grid values use
' mixed case.
Namespace Project.Details
Module Constants
    Public Const TAB_MAIN As String = "Main"
    '2024-08-04
    Public Const TAB_PROJECTACTION As String = "ProjectAction"
    '2024-08-04
    Public Const TAB_CLIENTEXTENSIONTYPE As String = "ClientExtensionType"
    ''' <summary>
    ''' Each grid tab's value is the matching grid's value with the trailing Grid removed, for
    ''' example Project_Related and Project_RelatedGrid, so keep each pair in step if either
    ''' changes.
    ''' </summary>
    Public Const TAB_PROJECT_RELATED As String = "Project_Related"
    Public Const TAB_PROJECT_CHILD As String = "Project_Child"
    Public Const TAB_PROJECTQUALITY As String = "ProjectQuality"
    Public Const TAB_LEGACYPROJECT As String = "LegacyProject"

    '2024-08-04
    Public Const PROJECTACTIONGRID As String = "ProjectActionGrid"
    '2024-08-04

    Public Const CLIENTEXTENSIONTYPEGRID As String = "ClientExtensionTypeGrid"
    Public Const PROJECT_RELATEDGRID As String = "Project_RelatedGrid"
    Public Const PROJECT_CHILDGRID As String = "Project_ChildGrid"
    Public Const PROJECTQUALITYGRID As String = "ProjectQualityGrid"
    Public Const LEGACYPROJECTGRID As String = "LegacyProjectGrid"

    Public Const EDITPROJECTBUTTON As String = "EDITPROJECTBUTTON"
    '2024-08-04
    Public Const ADDPROJECTACTIONBUTTON As String = "ADDPROJECTACTIONBUTTON"
    '2024-08-04
    Public Const ADDTIMESHEETBUTTON As String = "ADDTIMESHEETBUTTON"
    Public Const ADDPROJECTBUTTON As String = "ADDPROJECTBUTTON"
    Public Const VIEWTAXRETURNBUTTON As String = "VIEWTAXRETURNBUTTON"
    Public Const EDITLEGACYPROJECTBUTTON As String = "EDITLEGACYPROJECTBUTTON"
    Public Const DELETEPROJECTBUTTON As String = "DELETEPROJECTBUTTON"

    ''' <summary>
    ''' The MAIN_ prefix matches the upper-cased TAB_MAIN value, just as the other button prefixes
    ''' match upper-cased grid values. No grid key for Main is declared.
    ''' </summary>
    Public Const MAIN_EDITPARENTPROJECTBUTTON As String = "MAIN_EDITPARENTPROJECTBUTTON"
    Public Const MAIN_EDITCLIENTBUTTON As String = "MAIN_EDITCLIENTBUTTON"

    '2024-08-04
    Public Const PROJECTACTIONGRID_VIEWPROJECTEFFICIENCYBUTTON As String = "PROJECTACTIONGRID_VIEWPROJECTEFFICIENCYBUTTON"
    Public Const PROJECTACTIONGRID_DELETEBUTTON As String = "PROJECTACTIONGRID_DELETEBUTTON"
    '2024-08-04
    Public Const CLIENTEXTENSIONTYPE_ADDCLIENTEXTENSIONTYPEBUTTON As String = "CLIENTEXTENSIONTYPE_ADDCLIENTEXTENSIONTYPEBUTTON"
    ''' <summary>
    ''' This prefix is CLIENTEXTENSIONTYPEGRID_, while the add button one line up uses
    ''' CLIENTEXTENSIONTYPE_ without the grid suffix, so the two cannot be built from one shared
    ''' prefix.
    ''' </summary>
    Public Const CLIENTEXTENSIONTYPEGRID_EDITCLIENTEXTENSIONTYPEBUTTON As String = "CLIENTEXTENSIONTYPEGRID_EDITCLIENTEXTENSIONTYPEBUTTON"
    Public Const PROJECT_RELATEDGRID_EDITPROJECTBUTTON As String = "PROJECT_RELATEDGRID_EDITPROJECTBUTTON"
    Public Const PROJECT_CHILDGRID_EDITPROJECTBUTTON As String = "PROJECT_CHILDGRID_EDITPROJECTBUTTON"
    Public Const PROJECTQUALITYGRID_EDITPROJECTQUALITYBUTTON As String = "PROJECTQUALITYGRID_EDITPROJECTQUALITYBUTTON"
    Public Const PROJECTQUALITYGRID_VIEWPROJECTEFFICIENCYBUTTON As String = "PROJECTQUALITYGRID_VIEWPROJECTEFFICIENCYBUTTON"
    Public Const PROJECTQUALITYGRID_PROJECTQUALITY_NOTREQUIREDBUTTON As String = "PROJECTQUALITYGRID_PROJECTQUALITY_NOTREQUIREDBUTTON"
    Public Const PROJECTQUALITYGRID_UNDOPROJECTQUALITY_NOTREQUIREDBUTTON As String = "PROJECTQUALITYGRID_UNDOPROJECTQUALITY_NOTREQUIREDBUTTON"
    Public Const LEGACYPROJECTGRID_EDITPROJECTBUTTON As String = "LEGACYPROJECTGRID_EDITPROJECTBUTTON"
End Module
End Namespace
