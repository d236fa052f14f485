' Keys for the Main tab and one MAIN_-prefixed edit-address button.
Namespace TaxCharityContribution.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"
    Public Const MAIN_EDITADDRESSBUTTON As String = "MAIN_EDITADDRESSBUTTON"
End Module
End Namespace
