' String keys for the main tab, the grid and the add and edit buttons of this travel editor.
Namespace TaxReturn_USTravel.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXTRIPBUTTON As String = "MAIN_ADDTAXTRIPBUTTON"
    Public Const GRID_EDITTAXTRIPBUTTON As String = "GRID_EDITTAXTRIPBUTTON"

End Module
End Namespace
