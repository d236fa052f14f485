Namespace DAL.Silos.EventLog_CCHTaxReturnExport
''' <summary>
''' Column names read from usp_GetEventLog_CCHTaxReturnExport rows.
''' </summary>
Public Module Fields
    ''' <summary>
    ''' These six names match the client export silo's, but they are separate variables, so each
    ''' silo's lookups can be changed on their own.
    ''' </summary>
    Public COMPOSITEEVENTSTATUSNAME As String = "COMPOSITEEVENTSTATUSNAME"
    Public ENDLOCALDATETIME As String = "ENDLOCALDATETIME"
    Public EVENTLOGID As String = "EVENTLOGID"
    Public EVENTSECONDS As String = "EVENTSECONDS"
    Public STARTLOCALDATETIME As String = "STARTLOCALDATETIME"
    Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
End Module
End Namespace
