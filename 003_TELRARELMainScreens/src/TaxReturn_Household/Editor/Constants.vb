' Defines TAB_MAIN, GRID and one add and one edit button key, each button value equal to its name.
Namespace TaxReturn_Household.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"
    Public Const MAIN_ADDTAXHOUSEHOLDBUTTON As String = "MAIN_ADDTAXHOUSEHOLDBUTTON"
    Public Const GRID_EDITTAXHOUSEHOLDBUTTON As String = "GRID_EDITTAXHOUSEHOLDBUTTON"
End Module
End Namespace
