' Defines TAB_MAIN as "Main", usable unqualified by code inside TaxReturn_LifeInsurance.Editor.
Namespace TaxReturn_LifeInsurance.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
