' Holds TAB_MAIN as "Main" for code in TaxEmploymentStockOption_NonUS.Editor, no prefix needed.
Namespace TaxEmploymentStockOption_NonUS.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
