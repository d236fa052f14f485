' Defines TAB_MAIN as "Main", usable unqualified by code inside TaxReturn_HSADistribution.Editor.
Namespace TaxReturn_HSADistribution.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
