' Holds TAB_MAIN as "Main"; module members need no prefix within TaxDependentExpense.Editor.
Namespace TaxDependentExpense.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
