' Holds the string keys for the main tab, the grid and the add and edit buttons of this tax paid
' editor.
Namespace TaxReturn_NonUSTaxPaid.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXPAYMENT_NONUSBUTTON As String = "MAIN_ADDTAXPAYMENT_NONUSBUTTON"
    Public Const GRID_EDITTAXPAYMENT_NONUSBUTTON As String = "GRID_EDITTAXPAYMENT_NONUSBUTTON"


End Module
End Namespace
