' Supplies keys for a list screen's filter data, grid tab and grid, an export button and two grid
' buttons.
Namespace ClientExtensionType.List

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const GRID As String = "Grid"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_EDITCLIENTEXTENSIONTYPEBUTTON As String = "GRID_EDITCLIENTEXTENSIONTYPEBUTTON"
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"
End Module
End Namespace
