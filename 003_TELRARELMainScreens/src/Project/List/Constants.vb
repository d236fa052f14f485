' Keys for a list screen's filter data, grid tab, grid, top buttons and grid-row edit buttons.
Namespace Project.List
Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    ''' <summary>
    ''' Shares the value Grid with TAB_GRID, so the strings alone cannot tell the two keys apart.
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const ADDPROJECTBUTTON As String = "ADDPROJECTBUTTON"
    Public Const ADDPROJECT_COPYBUTTON As String = "ADDPROJECT_COPYBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"

    Public Const GRID_EDITLEGACYPROJECTBUTTON As String = "GRID_EDITLEGACYPROJECTBUTTON"
    Public Const GRID_EDITPROJECTBUTTON As String = "GRID_EDITPROJECTBUTTON"
End Module
End Namespace
