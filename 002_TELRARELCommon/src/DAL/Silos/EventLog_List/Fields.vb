Namespace DAL.Silos.EventLog_List
''' <summary>
''' Column names read from usp_System_GetEventLog_List rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each value is the column name spelled exactly as its field. The members are Public variables
    ''' rather than constants, so an assignment anywhere changes the name that every later lookup
    ''' uses.
    ''' </summary>
    Public EVENTLOG_LISTID As String = "EVENTLOG_LISTID"
    Public EVENTLOG_LISTNAME As String = "EVENTLOG_LISTNAME"
    Public EVENTLOGID As String = "EVENTLOGID"
    Public EVENTNAME As String = "EVENTNAME"
    Public EVENTSTATUSNAME As String = "EVENTSTATUSNAME"
    Public COMPOSITEEVENTSTATUSNAME As String = "COMPOSITEEVENTSTATUSNAME"
    ''' <summary>
    ''' Matches the JobID filter property of this silo's CacheItem only by spelling; nothing in that
    ''' CacheItem reads this module.
    ''' </summary>
    Public JOBID As String = "JOBID"
    Public SCHEDULEID As String = "SCHEDULEID"
    Public PARAMETERTEXT As String = "PARAMETERTEXT"
    Public NOTES As String = "NOTES"
    Public STARTLOCALDATETIME As String = "STARTLOCALDATETIME"
    Public ENDLOCALDATETIME As String = "ENDLOCALDATETIME"
    Public EVENTSECONDS As String = "EVENTSECONDS"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
