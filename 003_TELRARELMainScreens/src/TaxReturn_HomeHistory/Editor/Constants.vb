' Defines TAB_MAIN, GRID and one add and one edit button key; each button value equals its own
' name.
Namespace TaxReturn_HomeHistory.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"
    Public Const MAIN_ADDTAXHOMEHISTORYBUTTON As String = "MAIN_ADDTAXHOMEHISTORYBUTTON"
    Public Const GRID_EDITTAXHOMEHISTORYBUTTON As String = "GRID_EDITTAXHOMEHISTORYBUTTON"
End Module
End Namespace
