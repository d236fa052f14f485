' String keys for the main tab, the grid and the add and edit buttons, where MAIN_ and GRID_ match
' "Main" and "Grid" in upper case.
Namespace TaxReturn_NonUSSelfEmploymentVehicle.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXSELFEMPLOYMENTVEHICLE_NONUSBUTTON As String = "MAIN_ADDTAXSELFEMPLOYMENTVEHICLE_NONUSBUTTON"
    Public Const GRID_EDITTAXSELFEMPLOYMENTVEHICLE_NONUSBUTTON As String = "GRID_EDITTAXSELFEMPLOYMENTVEHICLE_NONUSBUTTON"


End Module
End Namespace
