' Names the main tab, the grid and two buttons; each button key starts with the uppercased
' TAB_MAIN or GRID value, so "Main" gives MAIN_ and "Grid" gives GRID_.
Namespace TaxReturn_NonUSEmploymentStockOption.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXEMPLOYMENTSTOCKOPTION_NONUSBUTTON As String = "MAIN_ADDTAXEMPLOYMENTSTOCKOPTION_NONUSBUTTON"
    Public Const GRID_EDITTAXEMPLOYMENTSTOCKOPTION_NONUSBUTTON As String = "GRID_EDITTAXEMPLOYMENTSTOCKOPTION_NONUSBUTTON"

End Module
End Namespace
