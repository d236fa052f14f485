' Keys for the main tab, the grid and the add and edit buttons; Const values are compiled into
' each place that uses them.
Namespace TaxReturn_USSelfEmployment.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXSELFEMPLOYMENT_USBUTTON As String = "MAIN_ADDTAXSELFEMPLOYMENT_USBUTTON"
    Public Const GRID_EDITTAXSELFEMPLOYMENT_USBUTTON As String = "GRID_EDITTAXSELFEMPLOYMENT_USBUTTON"


End Module
End Namespace
