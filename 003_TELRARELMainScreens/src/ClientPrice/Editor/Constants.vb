' Holds the one Main tab key this editor screen needs.
Namespace ClientPrice.Editor

Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
