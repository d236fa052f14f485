' String keys for the grid tab, the grid and its delete-button column.
Namespace Affiliation.List

Module Constants
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
End Module
End Namespace
