Namespace DAL.Silos.DBScheduleJob_TaskList
''' <summary>
''' Column names read from usp_System_GetDBScheduleJob_TaskList rows.
''' </summary>
Public Module Fields
    Public DBSCHEDULEJOB_TASKLISTID As String = "DBSCHEDULEJOB_TASKLISTID"
    Public DBSCHEDULEJOB_TASKLISTNAME As String = "DBSCHEDULEJOB_TASKLISTNAME"
End Module
End Namespace
