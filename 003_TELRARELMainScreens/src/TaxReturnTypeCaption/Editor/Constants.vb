' Defines TAB_MAIN and one button key whose value equals its name.
Namespace TaxReturnTypeCaption.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const MAIN_ADDDBCAPTIONKEYWORDBUTTON As String = "MAIN_ADDDBCAPTIONKEYWORDBUTTON"
End Module
End Namespace
