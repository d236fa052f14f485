' String keys for the main tab and a button prefixed MAIN_.
Namespace TaxSelfEmployment_US.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"

    Public Const MAIN_EDITADDRESSBUTTON As String = "MAIN_EDITADDRESSBUTTON"

End Module
End Namespace
