' Defines TAB_MAIN and MAIN_EDITADDRESSBUTTON; the button value spells its own constant name.
Namespace TaxDependentProvider.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const MAIN_EDITADDRESSBUTTON As String = "MAIN_EDITADDRESSBUTTON"
End Module
End Namespace
