' Names the main tab, the grid and the add and edit buttons; the module is Friend by default, so
' these keys stay inside this assembly.
Namespace TaxReturn_PropertyImprovement.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXPROPERTYIMPROVEMENTBUTTON As String = "MAIN_ADDTAXPROPERTYIMPROVEMENTBUTTON"
    Public Const GRID_EDITTAXPROPERTYIMPROVEMENTBUTTON As String = "GRID_EDITTAXPROPERTYIMPROVEMENTBUTTON"

End Module
End Namespace
