' Holds the About editor's main tab name as a shared constant.
Namespace About.Editor

Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
