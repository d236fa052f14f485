' Supplies filter, Main tab and grid keys, plus select-all and deselect-all buttons prefixed MAIN_
' rather than GRID_.
Namespace DBUser_TeamMember.Details

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_SELECTALLBUTTON As String = "MAIN_SELECTALLBUTTON"
    Public Const MAIN_DESELECTALLBUTTON As String = "MAIN_DESELECTALLBUTTON"
End Module
End Namespace
