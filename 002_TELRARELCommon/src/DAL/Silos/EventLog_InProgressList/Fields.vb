Namespace DAL.Silos.EventLog_InProgressList
''' <summary>
''' Column names read from usp_System_GetEventLog_InProgressList rows.
''' </summary>
Public Module Fields
    Public EVENTLOG_INPROGRESSLISTID As String = "EVENTLOG_INPROGRESSLISTID"
    Public EVENTLOG_INPROGRESSLISTNAME As String = "EVENTLOG_INPROGRESSLISTNAME"
End Module
End Namespace
