' Supplies the string keys for a details screen's filter data, its grid, an import event log tab
' with its grid, and their buttons.
Namespace CCHTaxReturnImportLog.Details

Module Constants
    Public Const FILTER_DATA As String = "FILTER_DATA"
    Public Const TAB_GRID As String = "Grid"
    Public Const TAB_EVENTLOG_CCHTAXRETURNIMPORT As String = "EventLog_CCHTaxReturnImport"
    Public Const GRID As String = "Grid"
    Public Const EVENTLOG_CCHTAXRETURNIMPORTGRID As String = "EventLog_CCHTaxReturnImportGrid"

    ''' <summary>
    ''' These two keys have no grid prefix, unlike the three keys after them.
    ''' </summary>
    Public Const CCHTAXRETURNIMPORTBUTTON As String = "CCHTAXRETURNIMPORTBUTTON"
    Public Const EXPORTREPORTBUTTON As String = "EXPORTREPORTBUTTON"
    Public Const GRID_SHOWERRORMESSAGEBUTTON As String = "GRID_SHOWERRORMESSAGEBUTTON"
    Public Const GRID_EDITCLIENTBUTTON As String = "GRID_EDITCLIENTBUTTON"
    Public Const EVENTLOG_CCHTAXRETURNIMPORTGRID_EDITEVENTLOGBUTTON As String = "EVENTLOG_CCHTAXRETURNIMPORTGRID_EDITEVENTLOGBUTTON"

End Module
End Namespace
