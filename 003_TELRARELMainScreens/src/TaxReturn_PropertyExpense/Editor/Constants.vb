' String keys for the main tab, the grid and two buttons; the add key starts with MAIN_ and the
' edit key with GRID_, matching the uppercased tab and grid values.
Namespace TaxReturn_PropertyExpense.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXPROPERTYEXPENSEBUTTON As String = "MAIN_ADDTAXPROPERTYEXPENSEBUTTON"
    Public Const GRID_EDITTAXPROPERTYEXPENSEBUTTON As String = "GRID_EDITTAXPROPERTYEXPENSEBUTTON"

End Module
End Namespace
