Namespace DAL.Silos.TimesheetType
''' <summary>
''' Column names read from usp_GetTimesheetType rows.
''' </summary>
Public Module Fields
    Public ISINTERNAL As String = "ISINTERNAL"
    Public ISPROJECT As String = "ISPROJECT"
    Public TIMESHEETTYPEID As String = "TIMESHEETTYPEID"
    Public TIMESHEETTYPENAME As String = "TIMESHEETTYPENAME"
End Module
End Namespace
