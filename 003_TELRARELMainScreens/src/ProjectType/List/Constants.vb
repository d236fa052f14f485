' Keys for filter data, one grid tab and its grid, add and export buttons, and a grid-row edit
' button.
Namespace ProjectType.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    Public Const GRID As String = "Grid"
    Public Const ADDPROJECTTYPEBUTTON As String = "ADDPROJECTTYPEBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_EDITPROJECTTYPEBUTTON As String = "GRID_EDITPROJECTTYPEBUTTON"
End Module
End Namespace
