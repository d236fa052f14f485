Namespace DAL.Silos.EventLog
''' <summary>
''' Column names read from usp_System_GetEventLog rows.
''' </summary>
Public Module Fields
    Public EVENTLOGID As String = "EVENTLOGID"
    Public EVENTLOGNAME As String = "EVENTLOGNAME"
End Module
End Namespace
