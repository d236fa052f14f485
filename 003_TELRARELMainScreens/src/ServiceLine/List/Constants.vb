' Keys for one grid tab and its grid, both valued Grid.
Namespace ServiceLine.List
Module Constants
    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
End Module
End Namespace
