' Defines TAB_MAIN as "Main", usable unqualified by code inside TaxReturn_LastTaxFileYear.Editor.
Namespace TaxReturn_LastTaxFileYear.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
