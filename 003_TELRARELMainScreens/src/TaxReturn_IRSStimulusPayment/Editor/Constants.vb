' Defines TAB_MAIN as "Main", usable unqualified by code inside
' TaxReturn_IRSStimulusPayment.Editor.
Namespace TaxReturn_IRSStimulusPayment.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
