' Defines keys for an editor with two grids, expense and provider, each paired with one add button
' and one edit button. Each edit button's name and value begin with its grid constant's name, and
' each button value equals its own name, while the grid values use mixed case.
Namespace TaxReturn_DependentExpense.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const TAXDEPENDENTEXPENSEGRID As String = "TaxDependentExpenseGrid"
    Public Const TAXDEPENDENTPROVIDERGRID As String = "TaxDependentProviderGrid"

    Public Const MAIN_ADDTAXDEPENDENTEXPENSEBUTTON As String = "MAIN_ADDTAXDEPENDENTEXPENSEBUTTON"
    Public Const MAIN_ADDTAXDEPENDENTPROVIDERBUTTON As String = "MAIN_ADDTAXDEPENDENTPROVIDERBUTTON"
    Public Const TAXDEPENDENTEXPENSEGRID_EDITTAXDEPENDENTEXPENSEBUTTON As String = "TAXDEPENDENTEXPENSEGRID_EDITTAXDEPENDENTEXPENSEBUTTON"
    Public Const TAXDEPENDENTPROVIDERGRID_EDITTAXDEPENDENTPROVIDERBUTTON As String = "TAXDEPENDENTPROVIDERGRID_EDITTAXDEPENDENTPROVIDERBUTTON"
End Module
End Namespace
