' Keys for a list screen: a filter data key, the grid tab, the grid, add and export buttons, and a
' GRID_-prefixed edit button.
Namespace Timesheet.List

Module Constants 'Global to the Form

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_GRID As String = "Grid"

    ''' <summary>
    ''' Same value as TAB_GRID.
    ''' </summary>
    Public Const GRID As String = "Grid"

    Public Const ADDTIMESHEETBUTTON As String = "ADDTIMESHEETBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_EDITTIMESHEETBUTTON As String = "GRID_EDITTIMESHEETBUTTON"

End Module
End Namespace
