Namespace DAL.Silos.DBScheduler
''' <summary>
''' Column names read from usp_System_GetDBScheduler rows.
''' </summary>
Public Module Fields
    Public DBSCHEDULERID As String = "DBSCHEDULERID"
    Public DBSCHEDULERNAME As String = "DBSCHEDULERNAME"
    Public SCHEDULERID As String = "SCHEDULERID"
    Public SCHEDULERNAME As String = "SCHEDULERNAME"
End Module
End Namespace
