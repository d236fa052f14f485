' Keys for a list screen's grid tab, its grid and a delete button.
Namespace TaxThreshold.List

Module Constants 'Global to the Form

    Public Const TAB_GRID As String = "Grid"

    ''' <summary>
    ''' Same "Grid" text as TAB_GRID.
    ''' </summary>
    Public Const GRID As String = "Grid"
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

End Module
End Namespace
