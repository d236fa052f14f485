Namespace DAL.Silos.DBScheduler_List
''' <summary>
''' Column names read from usp_System_GetDBScheduler_List rows.
''' </summary>
Public Module Fields
    Public DBSCHEDULER_LISTID As String = "DBSCHEDULER_LISTID"
    Public DBSCHEDULER_LISTNAME As String = "DBSCHEDULER_LISTNAME"
End Module
End Namespace
