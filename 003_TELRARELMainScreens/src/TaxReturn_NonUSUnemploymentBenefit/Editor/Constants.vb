' Keys for the main tab, the grid and two buttons; each value equals its constant's name, except
' TAB_MAIN and GRID, which use mixed case.
Namespace TaxReturn_NonUSUnemploymentBenefit.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXUNEMPLOYMENTBENEFITBUTTON As String = "MAIN_ADDTAXUNEMPLOYMENTBENEFITBUTTON"
    Public Const GRID_EDITTAXUNEMPLOYMENTBENEFITBUTTON As String = "GRID_EDITTAXUNEMPLOYMENTBENEFITBUTTON"


End Module
End Namespace
