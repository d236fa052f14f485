' Keys for filter data, one grid tab and its grid, an export button and two grid-row edit buttons.
Namespace Project_Fileholder.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_EDITLEGACYPROJECTBUTTON As String = "GRID_EDITLEGACYPROJECTBUTTON"
    Public Const GRID_EDITPROJECTBUTTON As String = "GRID_EDITPROJECTBUTTON"
End Module
End Namespace
