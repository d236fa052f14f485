Namespace DAL.Silos.DBScheduleJob_IsBlackOutTime
''' <summary>
''' Column names read from usp_System_GetDBScheduleJob_IsBlackOutTime rows.
''' </summary>
Public Module Fields
    Public DBSCHEDULEJOB_ISBLACKOUTTIMEID As String = "DBSCHEDULEJOB_ISBLACKOUTTIMEID"
    Public DBSCHEDULEJOB_ISBLACKOUTTIMENAME As String = "DBSCHEDULEJOB_ISBLACKOUTTIMENAME"
End Module
End Namespace
