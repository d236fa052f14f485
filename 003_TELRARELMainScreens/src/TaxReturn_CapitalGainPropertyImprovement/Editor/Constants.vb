' Defines TAB_MAIN, GRID and one add and one edit button key; each button value equals its own
' constant name exactly.
Namespace TaxReturn_CapitalGainPropertyImprovement.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"
    Public Const MAIN_ADDTAXCAPITALGAINPROPERTYIMPROVEMENTBUTTON As String = "MAIN_ADDTAXCAPITALGAINPROPERTYIMPROVEMENTBUTTON"
    Public Const GRID_EDITTAXCAPITALGAINPROPERTYIMPROVEMENTBUTTON As String = "GRID_EDITTAXCAPITALGAINPROPERTYIMPROVEMENTBUTTON"
End Module
End Namespace
