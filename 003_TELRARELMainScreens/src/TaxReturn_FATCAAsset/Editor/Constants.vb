' Defines TAB_MAIN as "Main", usable without qualification by code inside
' TaxReturn_FATCAAsset.Editor.
Namespace TaxReturn_FATCAAsset.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
