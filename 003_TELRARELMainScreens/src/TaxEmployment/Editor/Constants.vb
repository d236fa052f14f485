' Defines TAB_MAIN as "Main", usable without qualification by code inside TaxEmployment.Editor.
Namespace TaxEmployment.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
