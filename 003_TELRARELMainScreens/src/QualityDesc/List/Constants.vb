' Keys for filter data, one grid tab and its grid, an add button and a grid-row edit button.
Namespace QualityDesc.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
    Public Const ADDQUALITYDESCBUTTON As String = "ADDQUALITYDESCBUTTON"
    Public Const GRID_EDITQUALITYDESCBUTTON As String = "GRID_EDITQUALITYDESCBUTTON"
End Module
End Namespace
