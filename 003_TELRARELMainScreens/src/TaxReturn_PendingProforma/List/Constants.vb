' Keys for a list screen: a filter data key, the grid tab, the grid itself and its export, edit
' and delete buttons.
Namespace TaxReturn_PendingProforma.List

Module Constants 'Global to the Form

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    ''' <summary>
    ''' Holds the same text as TAB_GRID, so these two keys cannot be told apart by value.
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_EDITCLIENTBUTTON As String = "GRID_EDITCLIENTBUTTON"
    Public Const GRID_DELETEBUTTON As String = "GRID_DELETEBUTTON"

End Module
End Namespace
