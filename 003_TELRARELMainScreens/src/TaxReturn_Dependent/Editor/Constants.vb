' Defines TAB_MAIN, GRID and one add and one edit button key, each button value equal to its name.
Namespace TaxReturn_Dependent.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"
    Public Const MAIN_ADDTAXDEPENDENTBUTTON As String = "MAIN_ADDTAXDEPENDENTBUTTON"
    Public Const GRID_EDITTAXDEPENDENTBUTTON As String = "GRID_EDITTAXDEPENDENTBUTTON"
End Module
End Namespace
