' Holds the string keys for the main tab, the grid and the add and edit buttons of this interest
' editor.
Namespace TaxReturn_USInterest.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXINTEREST_USBUTTON As String = "MAIN_ADDTAXINTEREST_USBUTTON"
    Public Const GRID_EDITTAXINTEREST_USBUTTON As String = "GRID_EDITTAXINTEREST_USBUTTON"

End Module
End Namespace
