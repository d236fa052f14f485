Namespace DAL.Silos.EventStatus
''' <summary>
''' Column names read from usp_System_GetEventStatus rows.
''' </summary>
Public Module Fields
    Public EVENTSTATUSID As String = "EVENTSTATUSID"
    Public EVENTSTATUSNAME As String = "EVENTSTATUSNAME"
End Module
End Namespace
