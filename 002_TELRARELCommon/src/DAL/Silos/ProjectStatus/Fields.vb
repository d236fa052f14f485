' Names the two project status columns as string fields.
Namespace DAL.Silos.ProjectStatus
Public Module Fields
    Public PROJECTSTATUSID As String = "PROJECTSTATUSID"
    Public PROJECTSTATUSNAME As String = "PROJECTSTATUSNAME"
End Module
End Namespace
