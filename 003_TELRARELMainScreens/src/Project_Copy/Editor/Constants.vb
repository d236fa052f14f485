' One key, Main, for the single tab this editor declares.
Namespace Project_Copy.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
