' Supplies the string keys for a details screen's filter data, its grid tab, an event log tab with
' its grid, and their buttons.
Namespace CCHTaxReturnExportLog.Details

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const TAB_EVENTLOG_CCHTAXRETURNEXPORT As String = "EventLog_CCHTaxReturnExport"
    Public Const GRID As String = "Grid"
    Public Const EVENTLOG_CCHTAXRETURNEXPORTGRID As String = "EventLog_CCHTaxReturnExportGrid"

    ''' <summary>
    ''' Each value is the constant's own name, and each starts with the upper-cased key of one of
    ''' the grids above.
    ''' </summary>
    Public Const GRID_EDITCCHTAXRETURNEXPORTLOGBUTTON As String = "GRID_EDITCCHTAXRETURNEXPORTLOGBUTTON"
    Public Const GRID_EDITTAXRETURNBUTTON As String = "GRID_EDITTAXRETURNBUTTON"
    Public Const GRID_EDITCLIENTBUTTON As String = "GRID_EDITCLIENTBUTTON"
    Public Const EVENTLOG_CCHTAXRETURNEXPORTGRID_EDITEVENTLOGBUTTON As String = "EVENTLOG_CCHTAXRETURNEXPORTGRID_EDITEVENTLOGBUTTON"
End Module
End Namespace
