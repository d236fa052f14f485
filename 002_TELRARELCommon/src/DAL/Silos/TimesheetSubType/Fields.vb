Namespace DAL.Silos.TimesheetSubType
''' <summary>
''' Column names read from usp_GetTimesheetSubType rows.
''' </summary>
Public Module Fields
    Public TIMESHEETSUBTYPEID As String = "TIMESHEETSUBTYPEID"
    Public TIMESHEETSUBTYPENAME As String = "TIMESHEETSUBTYPENAME"
End Module
End Namespace
