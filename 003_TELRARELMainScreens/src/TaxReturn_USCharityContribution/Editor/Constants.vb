' Keys for the main tab, the grid and two buttons; each button key begins with the uppercased
' TAB_MAIN or GRID value, so "Grid" yields GRID_.
Namespace TaxReturn_USCharityContribution.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXCHARITYCONTRIBUTIONBUTTON As String = "MAIN_ADDTAXCHARITYCONTRIBUTIONBUTTON"
    Public Const GRID_EDITTAXCHARITYCONTRIBUTIONBUTTON As String = "GRID_EDITTAXCHARITYCONTRIBUTIONBUTTON"

End Module
End Namespace
