' Keys for the main tab, the grid and the two buttons; the module has no access modifier, so it is
' Friend and visible only inside this assembly.
Namespace TaxReturn_NonUSSelfEmployment.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXSELFEMPLOYMENT_NONUSBUTTON As String = "MAIN_ADDTAXSELFEMPLOYMENT_NONUSBUTTON"
    Public Const GRID_EDITTAXSELFEMPLOYMENT_NONUSBUTTON As String = "GRID_EDITTAXSELFEMPLOYMENT_NONUSBUTTON"


End Module
End Namespace
