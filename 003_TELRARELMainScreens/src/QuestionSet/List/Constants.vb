' Keys for one grid tab, its grid and a grid delete button.
Namespace QuestionSet.List
Module Constants
    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
End Module
End Namespace
