' Supplies keys for a list screen's filter data, grid tab and grid, an export button and two grid
' edit buttons.
Namespace LegacyProject.List

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_EDITPROJECTBUTTON As String = "GRID_EDITPROJECTBUTTON"
    Public Const GRID_EDITLEGACYPROJECTBUTTON As String = "GRID_EDITLEGACYPROJECTBUTTON"
End Module
End Namespace
