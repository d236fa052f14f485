' Defines TAB_MAIN as "Main", usable without qualification by code inside TaxPayment_IRS.Editor.
Namespace TaxPayment_IRS.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
