' Holds only the Main tab key for this details screen.
Namespace Office.Details

Module Constants
    Public Const TAB_MAIN As String = "Main"
End Module
End Namespace
