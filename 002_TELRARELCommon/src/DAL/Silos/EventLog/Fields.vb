Namespace DAL.Silos.EventLog
''' <summary>
''' Column names read from usp_System_GetEventLog rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' Each value is the same text as its field name and is used to look up a column in the
    ''' returned rows. These are Public variables, not constants, so an assignment anywhere changes
    ''' the lookup for every caller that reads them.
    ''' </summary>
    Public EVENTLOGID As String = "EVENTLOGID"
    Public EVENTLOGNAME As String = "EVENTLOGNAME"
    Public EVENTNAME As String = "EVENTNAME"
    Public EVENTSTATUSNAME As String = "EVENTSTATUSNAME"
    Public COMPOSITEEVENTSTATUSNAME As String = "COMPOSITEEVENTSTATUSNAME"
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
