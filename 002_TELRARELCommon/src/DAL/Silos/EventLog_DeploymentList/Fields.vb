Namespace DAL.Silos.EventLog_DeploymentList
''' <summary>
''' Column names read from usp_System_GetEventLog_DeploymentList rows.
''' </summary>
Public Module Fields
    Public EVENTLOG_DEPLOYMENTLISTID As String = "EVENTLOG_DEPLOYMENTLISTID"
    Public EVENTLOG_DEPLOYMENTLISTNAME As String = "EVENTLOG_DEPLOYMENTLISTNAME"
End Module
End Namespace
