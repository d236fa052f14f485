' Defines keys for an editor with two grids, non-US and US expenses, each with one add button and
' one edit button. Each edit key's name and value begin with its grid constant's name, and each
' button value equals its own name.
Namespace TaxReturn_Expenses.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const TAXEXPENSE_NONUSGRID As String = "TaxExpense_NonUSGrid"
    Public Const TAXEXPENSE_USGRID As String = "TaxExpense_USGrid"

    Public Const MAIN_ADDTAXEXPENSE_USEXPENSEBUTTON As String = "MAIN_ADDTAXEXPENSE_USEXPENSEBUTTON"
    Public Const MAIN_ADDTAXEXPENSE_NONUSEXPENSEBUTTON As String = "MAIN_ADDTAXEXPENSE_NONUSEXPENSEBUTTON"
    Public Const TAXEXPENSE_NONUSGRID_EDITTAXEXPENSE_NONUSEXPENSEBUTTON As String = "TAXEXPENSE_NONUSGRID_EDITTAXEXPENSE_NONUSEXPENSEBUTTON"
    Public Const TAXEXPENSE_USGRID_EDITTAXEXPENSE_USEXPENSEBUTTON As String = "TAXEXPENSE_USGRID_EDITTAXEXPENSE_USEXPENSEBUTTON"
End Module
End Namespace
