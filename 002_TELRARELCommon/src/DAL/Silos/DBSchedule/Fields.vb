Namespace DAL.Silos.DBSchedule
''' <summary>
''' Column names read from usp_System_GetDBSchedule rows.
''' </summary>
Public Module Fields
    Public SCHEDULEID As String = "SCHEDULEID"
    Public SCHEDULENAME As String = "SCHEDULENAME"
End Module
End Namespace
