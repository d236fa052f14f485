' Keys for filter data, one grid tab, its grid and a grid delete button.
Namespace TaxAuthority.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
End Module
End Namespace
