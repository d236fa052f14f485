' Supplies keys for a list screen's filter data, grid tab and grid, and two GRID_ buttons.
Namespace ExtensionType.List

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const GRID_VIEWPROJECTTYPEBUTTON As String = "GRID_VIEWPROJECTTYPEBUTTON"
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
End Module
End Namespace
