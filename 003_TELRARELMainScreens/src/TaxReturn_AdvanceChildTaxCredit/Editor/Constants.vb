' Defines TAB_MAIN, GRID and two button keys for this editor; each button value equals its
' constant name, e.g. "MAIN_ADDTAXADVANCECHILDTAXCREDITBUTTON".
Namespace TaxReturn_AdvanceChildTaxCredit.Editor
Module Constants
    Public Const TAB_MAIN As String = "Main"

    Public Const GRID As String = "Grid"
    Public Const MAIN_ADDTAXADVANCECHILDTAXCREDITBUTTON As String = "MAIN_ADDTAXADVANCECHILDTAXCREDITBUTTON"
    Public Const GRID_EDITTAXADVANCECHILDTAXCREDITBUTTON As String = "GRID_EDITTAXADVANCECHILDTAXCREDITBUTTON"
End Module
End Namespace
