' Holds the string keys for the main tab, the grid and the add and edit buttons of this employment
' income editor.
Namespace TaxReturn_NonUSEmploymentIncome.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXEMPLOYMENTBUTTON As String = "MAIN_ADDTAXEMPLOYMENTBUTTON"
    Public Const GRID_EDITTAXEMPLOYMENTBUTTON As String = "GRID_EDITTAXEMPLOYMENTBUTTON"


End Module
End Namespace
