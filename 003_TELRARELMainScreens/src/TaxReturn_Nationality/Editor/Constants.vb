' Defines TAB_MAIN and one button key whose value equals its own name.
Namespace TaxReturn_Nationality.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const MAIN_CLEARPROFORMAINFOBUTTON As String = "MAIN_CLEARPROFORMAINFOBUTTON"
End Module
End Namespace
