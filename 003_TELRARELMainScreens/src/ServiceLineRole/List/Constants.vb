' Keys for filter data, one grid tab and its grid.
Namespace ServiceLineRole.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
End Module
End Namespace
