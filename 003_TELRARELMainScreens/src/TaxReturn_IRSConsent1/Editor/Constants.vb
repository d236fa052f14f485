' Defines TAB_MAIN as "Main", usable without qualification by code inside
' TaxReturn_IRSConsent1.Editor.
Namespace TaxReturn_IRSConsent1.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
