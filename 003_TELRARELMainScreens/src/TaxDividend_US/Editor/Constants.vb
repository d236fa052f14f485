' Defines TAB_MAIN as "Main", usable without qualification by code inside TaxDividend_US.Editor.
Namespace TaxDividend_US.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
