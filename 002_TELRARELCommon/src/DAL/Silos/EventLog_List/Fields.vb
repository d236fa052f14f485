Namespace DAL.Silos.EventLog_List
''' <summary>
''' Column names read from usp_System_GetEventLog_List rows.
''' </summary>
Public Module Fields
    Public EVENTLOG_LISTID As String = "EVENTLOG_LISTID"
    Public EVENTLOG_LISTNAME As String = "EVENTLOG_LISTNAME"
End Module
End Namespace
