' Defines only the Main tab key for this import editor screen.
Namespace CSVImport_ExchangeRateDate.Editor

Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
