' Holds the string keys for the main tab, the grid and the add and edit buttons of this editor.
Namespace TaxReturn_PropertyIncome.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXPROPERTYBUTTON As String = "MAIN_ADDTAXPROPERTYBUTTON"
    Public Const GRID_EDITTAXPROPERTYBUTTON As String = "GRID_EDITTAXPROPERTYBUTTON"

End Module
End Namespace
