' Keys for a details screen with two tabs, each with its own grid, plus one export button per tab
' and one row button per grid.
Namespace TimesheetKPI.Details

Module Constants 'Global to the Form

    Public Const FILTER_DATA As String = "FILTER_DATA"

    Public Const TAB_TIMESHEETKPI_SUMMARY As String = "TimesheetKPI_Summary"
    Public Const TAB_TIMESHEETKPI As String = "TimesheetKPI"

    Public Const TIMESHEETKPI_SUMMARYGRID As String = "TimesheetKPI_SummaryGrid"
    Public Const TIMESHEETKPIGRID As String = "TimesheetKPIGrid"

    Public Const EXPORTTIMESHEETKPI_SUMMARYBUTTON As String = "EXPORTTIMESHEETKPI_SUMMARYBUTTON"
    Public Const EXPORTTIMESHEETKPIBUTTON As String = "EXPORTTIMESHEETKPIBUTTON"

    ''' <summary>
    ''' Starts with the uppercased TIMESHEETKPI_SUMMARYGRID value: "TimesheetKPI_SummaryGrid"
    ''' becomes TIMESHEETKPI_SUMMARYGRID_.
    ''' </summary>
    Public Const TIMESHEETKPI_SUMMARYGRID_EDITTIMESHEETKPIBUTTON As String = "TIMESHEETKPI_SUMMARYGRID_EDITTIMESHEETKPIBUTTON"
    ''' <summary>
    ''' Prefixed by the uppercased TIMESHEETKPIGRID value "TimesheetKPIGrid".
    ''' </summary>
    Public Const TIMESHEETKPIGRID_VIEWTIMESHEETBUTTON As String = "TIMESHEETKPIGRID_VIEWTIMESHEETBUTTON"

End Module
End Namespace
