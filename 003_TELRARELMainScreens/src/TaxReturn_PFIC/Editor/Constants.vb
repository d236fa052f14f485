' String keys for the main tab, the grid and the add and edit buttons of this editor.
Namespace TaxReturn_PFIC.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXPFICBUTTON As String = "MAIN_ADDTAXPFICBUTTON"
    Public Const GRID_EDITTAXPFICBUTTON As String = "GRID_EDITTAXPFICBUTTON"


End Module
End Namespace
