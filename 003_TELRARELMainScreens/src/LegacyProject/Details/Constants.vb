' Supplies the Main tab key and four button keys, and only MAIN_EDITCLIENTBUTTON carries the tab's
' prefix.
Namespace LegacyProject.Details

Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const ADDPROJECTBUTTON As String = "ADDPROJECTBUTTON"
    Public Const EDITPROJECTBUTTON As String = "EDITPROJECTBUTTON"

    Public Const LEGACYPROJECT_CANNOTBECONVERTEDBUTTON As String = "LEGACYPROJECT_CANNOTBECONVERTEDBUTTON"
    Public Const MAIN_EDITCLIENTBUTTON As String = "MAIN_EDITCLIENTBUTTON"

End Module
End Namespace
