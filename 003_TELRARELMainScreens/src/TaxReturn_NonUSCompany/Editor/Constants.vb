' Defines TAB_MAIN, GRID and one add and one edit button key, each button value equal to its name.
Namespace TaxReturn_NonUSCompany.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"
    Public Const MAIN_ADDTAXCOMPANYBUTTON As String = "MAIN_ADDTAXCOMPANYBUTTON"
    Public Const GRID_EDITTAXCOMPANYBUTTON As String = "GRID_EDITTAXCOMPANYBUTTON"
End Module
End Namespace
