Namespace DAL.Silos.DBScheduleJobTable
''' <summary>
''' Column names read from usp_System_GetDBScheduleJobTable rows.
''' </summary>
Public Module Fields
    Public DBSCHEDULEJOBTABLEID As String = "DBSCHEDULEJOBTABLEID"
    Public DBSCHEDULEJOBTABLENAME As String = "DBSCHEDULEJOBTABLENAME"
End Module
End Namespace
