' Defines TAB_MAIN as "Main", usable without qualification by code inside
' TaxReturn_EducationExpense.Editor.
Namespace TaxReturn_EducationExpense.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
