' Names the main tab, the grid and the add and edit buttons, with the button keys prefixed MAIN_
' and GRID_.
Namespace TaxReturn_USDividend.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXDIVIDEND_USBUTTON As String = "MAIN_ADDTAXDIVIDEND_USBUTTON"
    Public Const GRID_EDITTAXDIVIDEND_USBUTTON As String = "GRID_EDITTAXDIVIDEND_USBUTTON"

End Module
End Namespace
