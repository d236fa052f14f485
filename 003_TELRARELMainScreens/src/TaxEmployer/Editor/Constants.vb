' Defines TAB_MAIN plus MAIN_EDITEMPLOYERADDRESSBUTTON, whose value equals the constant's own
' name.
Namespace TaxEmployer.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const MAIN_EDITEMPLOYERADDRESSBUTTON As String = "MAIN_EDITEMPLOYERADDRESSBUTTON"
End Module
End Namespace
