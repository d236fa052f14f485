' Holds only the Main tab key for this editor screen.
Namespace Login_TwoFactorValidate.Editor

Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
