' Holds just the Main tab key for this editor screen.
Namespace Config.Editor

Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
