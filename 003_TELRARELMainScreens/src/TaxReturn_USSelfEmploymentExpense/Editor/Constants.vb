' Names the main tab, the grid and two buttons; each button key starts with the uppercased
' TAB_MAIN or GRID value, as "Main" becomes MAIN_.
Namespace TaxReturn_USSelfEmploymentExpense.Editor

Module Constants 'Global to the Form

    Public Const TAB_MAIN As String = "Main"
    Public Const GRID As String = "Grid"

    Public Const MAIN_ADDTAXSELFEMPLOYMENTEXPENSE_USBUTTON As String = "MAIN_ADDTAXSELFEMPLOYMENTEXPENSE_USBUTTON"
    Public Const GRID_EDITTAXSELFEMPLOYMENTEXPENSE_USBUTTON As String = "GRID_EDITTAXSELFEMPLOYMENTEXPENSE_USBUTTON"

End Module
End Namespace
