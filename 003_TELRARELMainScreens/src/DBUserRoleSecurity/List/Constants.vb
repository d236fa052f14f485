' Supplies keys for a list screen's filter data, grid tab and grid, and one grid edit button.
Namespace DBUserRoleSecurity.List

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const GRID_EDITDBUSERROLESECURITYBUTTON As String = "GRID_EDITDBUSERROLESECURITYBUTTON"
End Module
End Namespace
