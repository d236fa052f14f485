' Defines TAB_MAIN, GRID and one add and one edit button key; each button value equals its own
' name.
Namespace TaxReturn_NonUSDividend.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"
    Public Const MAIN_ADDTAXDIVIDEND_NONUSBUTTON As String = "MAIN_ADDTAXDIVIDEND_NONUSBUTTON"
    Public Const GRID_EDITTAXDIVIDEND_NONUSBUTTON As String = "GRID_EDITTAXDIVIDEND_NONUSBUTTON"
End Module
End Namespace
