' Defines only the Main tab key used by this editor screen.
Namespace ChangeLog.Editor

Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
