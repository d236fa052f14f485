' String keys for the main tab, the grid and the add and edit buttons; the add key is prefixed
' MAIN_ and the edit key GRID_.
Namespace TaxReturn_USSelfEmploymentVehicle.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXSELFEMPLOYMENTVEHICLE_USBUTTON As String = "MAIN_ADDTAXSELFEMPLOYMENTVEHICLE_USBUTTON"
    Public Const GRID_EDITTAXSELFEMPLOYMENTVEHICLE_USBUTTON As String = "GRID_EDITTAXSELFEMPLOYMENTVEHICLE_USBUTTON"

End Module
End Namespace
