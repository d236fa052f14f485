' Names the main tab, the grid and the add and edit buttons; each button key begins with the
' uppercased value of TAB_MAIN or GRID.
Namespace TaxReturn_NonUSSelfEmploymentExpense.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXSELFEMPLOYMENTEXPENSE_NONUSBUTTON As String = "MAIN_ADDTAXSELFEMPLOYMENTEXPENSE_NONUSBUTTON"
    Public Const GRID_EDITTAXSELFEMPLOYMENTEXPENSE_NONUSBUTTON As String = "GRID_EDITTAXSELFEMPLOYMENTEXPENSE_NONUSBUTTON"


End Module
End Namespace
