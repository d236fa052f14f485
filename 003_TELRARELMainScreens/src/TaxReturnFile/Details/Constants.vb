' Defines one tab, one grid and three button keys for TaxReturnFile.Details; each button value
' matches its name exactly.
Namespace TaxReturnFile.Details
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const TAXRETURNFILEGRID As String = "TaxReturnFileGrid"

    Public Const DOWNLOADALLBUTTON As String = "DOWNLOADALLBUTTON"
    Public Const TAXRETURNFILEGRID_EXTOPENFILEBUTTON As String = "TAXRETURNFILEGRID_EXTOPENFILEBUTTON"
    Public Const TAXRETURNFILEGRID_DELETEBUTTON As String = "TAXRETURNFILEGRID_DELETEBUTTON"
End Module
End Namespace
