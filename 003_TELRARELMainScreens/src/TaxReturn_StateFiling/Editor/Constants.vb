' String keys for the main tab, the grid and the add and edit buttons of this state filing editor.
Namespace TaxReturn_StateFiling.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXSTATEFILINGBUTTON As String = "MAIN_ADDTAXSTATEFILINGBUTTON"
    Public Const GRID_EDITTAXSTATEFILINGBUTTON As String = "GRID_EDITTAXSTATEFILINGBUTTON"

End Module
End Namespace
