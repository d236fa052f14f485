' Defines TAB_MAIN as "Main", usable without qualification by code inside
' TaxPayment_USState.Editor.
Namespace TaxPayment_USState.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
