' Defines TAB_MAIN as "Main", usable unqualified by code inside TaxExpense_FEIEExpense.Editor.
Namespace TaxExpense_FEIEExpense.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
