' Defines TAB_MAIN and MAIN_EDITADDRESSBUTTON; the button value repeats its constant name exactly.
Namespace TaxProperty.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const MAIN_EDITADDRESSBUTTON As String = "MAIN_EDITADDRESSBUTTON"
End Module
End Namespace
