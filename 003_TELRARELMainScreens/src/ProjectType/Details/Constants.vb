' Keys for a Main tab, two grids, a screen delete button and one delete button per grid.
Namespace ProjectType.Details
Module Constants
    Public Const TAB_MAIN As String = "Main"

    ''' <summary>
    ''' Neither grid has a tab key of its own here; only TAB_MAIN is declared.
    ''' </summary>
    Public Const PROJECTTYPEEFFICIENCYGRID As String = "ProjectTypeEfficiencyGrid"
    Public Const PROJECTTYPEEXTENSIONTYPEGRID As String = "ProjectTypeExtensionTypeGrid"

    Public Const DELETEBUTTON As String = "DELETEBUTTON"

    Public Const PROJECTTYPEEFFICIENCYGRID_DELETEBUTTON As String = "PROJECTTYPEEFFICIENCYGRID_DELETEBUTTON"
    Public Const PROJECTTYPEEXTENSIONTYPEGRID_DELETEBUTTON As String = "PROJECTTYPEEXTENSIONTYPEGRID_DELETEBUTTON"
End Module
End Namespace
