' Names the main tab, the grid and the add and edit buttons; the button keys are prefixed MAIN_
' and GRID_.
Namespace TaxReturn_PFICSale.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXPFICSALEBUTTON As String = "MAIN_ADDTAXPFICSALEBUTTON"
    Public Const GRID_EDITTAXPFICSALEBUTTON As String = "GRID_EDITTAXPFICSALEBUTTON"


End Module
End Namespace
