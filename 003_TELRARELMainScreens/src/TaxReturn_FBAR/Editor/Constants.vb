' Defines TAB_MAIN, GRID and one add and one edit button key; button values equal their names.
Namespace TaxReturn_FBAR.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"
    Public Const MAIN_ADDTAXFBARBUTTON As String = "MAIN_ADDTAXFBARBUTTON"
    Public Const GRID_EDITTAXFBARBUTTON As String = "GRID_EDITTAXFBARBUTTON"
End Module
End Namespace
