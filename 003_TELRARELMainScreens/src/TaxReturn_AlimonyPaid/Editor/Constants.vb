' Defines TAB_MAIN, GRID and one add and one edit button key; each button value equals its name.
Namespace TaxReturn_AlimonyPaid.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"
    Public Const MAIN_ADDTAXALIMONY_PAIDBUTTON As String = "MAIN_ADDTAXALIMONY_PAIDBUTTON"
    Public Const GRID_EDITTAXALIMONY_PAIDBUTTON As String = "GRID_EDITTAXALIMONY_PAIDBUTTON"
End Module
End Namespace
