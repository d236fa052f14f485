' String keys for the main tab, the grid and the add and edit buttons; the button keys carry a
' MAIN_ or GRID_ prefix.
Namespace TaxReturn_NonUSInterest.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXINTEREST_NONUSBUTTON As String = "MAIN_ADDTAXINTEREST_NONUSBUTTON"
    Public Const GRID_EDITTAXINTEREST_NONUSBUTTON As String = "GRID_EDITTAXINTEREST_NONUSBUTTON"

End Module
End Namespace
