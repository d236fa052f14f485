' Keys for the Main tab and a button prefixed by that tab's upper-cased value.
Namespace TaxCapitalGainProperty.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const MAIN_EDITPROPERTYADDRESSBUTTON As String = "MAIN_EDITPROPERTYADDRESSBUTTON"
End Module
End Namespace
