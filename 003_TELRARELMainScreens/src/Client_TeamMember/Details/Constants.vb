' Supplies keys for a details screen's filter data, grid tab and grid, and select-all and
' deselect-all grid buttons.
Namespace Client_TeamMember.Details

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const GRID_DESELECTALLBUTTON As String = "GRID_DESELECTALLBUTTON"
    Public Const GRID_SELECTALLBUTTON As String = "GRID_SELECTALLBUTTON"
End Module
End Namespace
