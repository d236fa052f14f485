' Defines TAB_MAIN, GRID and one add and one edit button key; each button value equals its own
' name.
Namespace TaxReturn_NonUSCapitalGainNonProperty.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"
    Public Const MAIN_ADDTAXCAPITALGAINBUTTON As String = "MAIN_ADDTAXCAPITALGAINBUTTON"
    Public Const GRID_EDITTAXCAPITALGAINBUTTON As String = "GRID_EDITTAXCAPITALGAINBUTTON"
End Module
End Namespace
