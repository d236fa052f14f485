' Defines TAB_MAIN as "Main", usable without qualification by code inside TaxGift_FromCorp.Editor.
Namespace TaxGift_FromCorp.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
