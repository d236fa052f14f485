' Defines TAB_MAIN as "Main", usable unqualified by code inside
' TaxReturn_CorrespondenceAddress.Editor.
Namespace TaxReturn_CorrespondenceAddress.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
