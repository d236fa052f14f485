' Defines TAB_MAIN, one grid key and its add and edit button keys; the edit key's name begins with
' the grid constant's name.
Namespace TaxReturn_FEIEExpense.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const TAXEXPENSE_FEIEGRID As String = "TaxExpense_FEIEGrid"

    Public Const MAIN_ADDTAXEXPENSE_FEIEEXPENSEBUTTON As String = "MAIN_ADDTAXEXPENSE_FEIEEXPENSEBUTTON"
    Public Const TAXEXPENSE_FEIEGRID_EDITTAXEXPENSE_FEIEEXPENSEBUTTON As String = "TAXEXPENSE_FEIEGRID_EDITTAXEXPENSE_FEIEEXPENSEBUTTON"
End Module
End Namespace
