' String keys for this editor's main tab, its grid and the add and edit buttons, each a
' compile-time constant.
Namespace TaxReturn_NonUSEmployment.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"
    Public Const MAIN_ADDTAXEMPLOYERBUTTON As String = "MAIN_ADDTAXEMPLOYERBUTTON"
    Public Const GRID_EDITTAXEMPLOYERBUTTON As String = "GRID_EDITTAXEMPLOYERBUTTON"

End Module
End Namespace
