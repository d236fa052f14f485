' Defines TAB_MAIN as "Main", usable without qualification by code inside TaxCompany.Editor.
Namespace TaxCompany.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
