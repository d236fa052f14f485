' Defines TAB_MAIN and one button key whose value equals its own name.
Namespace TaxReturn_MaritalStatus.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const MAIN_CLEARPROFORMASPOUSEINFOBUTTON As String = "MAIN_CLEARPROFORMASPOUSEINFOBUTTON"
End Module
End Namespace
