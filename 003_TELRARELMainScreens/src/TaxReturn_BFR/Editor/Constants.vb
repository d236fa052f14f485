' Defines TAB_MAIN as "Main", usable without qualification by code inside TaxReturn_BFR.Editor.
Namespace TaxReturn_BFR.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
