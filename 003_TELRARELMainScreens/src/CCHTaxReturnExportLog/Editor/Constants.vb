' Holds the single tab key, Main, for this editor screen.
Namespace CCHTaxReturnExportLog.Editor

Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
