' String keys for the main tab, the grid and two buttons; each button value spells out its
' constant name, with a MAIN_ or GRID_ prefix.
Namespace TaxReturn_USEmploymentIncome.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXEMPLOYMENTSTOCKOPTION_USBUTTON As String = "MAIN_ADDTAXEMPLOYMENTSTOCKOPTION_USBUTTON"
    Public Const GRID_EDITTAXEMPLOYMENTSTOCKOPTION_USBUTTON As String = "GRID_EDITTAXEMPLOYMENTSTOCKOPTION_USBUTTON"

End Module
End Namespace
