' Holds the Main tab key and four buttons prefixed MAIN_, two of them named for selecting and
' clearing a file.
Namespace HelpText.Editor

Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const MAIN_ADDDBCAPTIONKEYWORDBUTTON As String = "MAIN_ADDDBCAPTIONKEYWORDBUTTON"
    Public Const MAIN_VIEWFILEREFIDBUTTON As String = "MAIN_VIEWFILEREFIDBUTTON"
    Public Const MAIN_SELECTFILEBUTTON As String = "MAIN_SELECTFILEBUTTON"
    Public Const MAIN_CLEARFILEBUTTON As String = "MAIN_CLEARFILEBUTTON"
End Module
End Namespace
