' Defines TAB_MAIN, GRID and one add and one edit button key; each button value equals its own
' name.
Namespace TaxReturn_IRAAccount.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"
    Public Const MAIN_ADDTAXIRACONTRIBUTIONBUTTON As String = "MAIN_ADDTAXIRACONTRIBUTIONBUTTON"
    Public Const GRID_EDITTAXIRACONTRIBUTIONBUTTON As String = "GRID_EDITTAXIRACONTRIBUTIONBUTTON"
End Module
End Namespace
