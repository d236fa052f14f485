' Supplies the string keys a details screen uses for its filter data, its two tabs with their
' grids, and the buttons on those grids.
Namespace CCHClientExportLog.Details

Friend Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const TAB_EVENTLOG_CCHCLIENTEXPORT As String = "EventLog_CCHClientExport"
    ''' <summary>
    ''' Same value as TAB_GRID, so both keys are the same string.
    ''' </summary>
    Public Const GRID As String = "Grid"
    Public Const EVENTLOG_CCHCLIENTEXPORTGRID As String = "EventLog_CCHClientExportGrid"

    Public Const GRID_EDITCLIENTBUTTON As String = "GRID_EDITCLIENTBUTTON"
    Public Const GRID_SHOWERRORMESSAGEBUTTON As String = "GRID_SHOWERRORMESSAGEBUTTON"
    Public Const EVENTLOG_CCHCLIENTEXPORTGRID_EDITEVENTLOGBUTTON As String = "EVENTLOG_CCHCLIENTEXPORTGRID_EDITEVENTLOGBUTTON"
End Module
End Namespace
