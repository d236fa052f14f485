Namespace DAL.Silos.WorkflowStatus_SimpleList
''' <summary>
''' Column names read from usp_GetWorkflowStatus_SimpleList rows.
''' </summary>
Public Module Fields
    Public WORKFLOWSTATUSID As String = "WORKFLOWSTATUSID"
    Public WORKFLOWSTATUSNAME As String = "WORKFLOWSTATUSNAME"
End Module
End Namespace
