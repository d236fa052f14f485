' Column names that ApplyLinq uses to read rows from the Project_SimpleList result table; they are
' public fields, not constants, so any code can reassign them.
Namespace DAL.Silos.Project_SimpleList
Public Module Fields

    Public PROJECTID As String = "PROJECTID"
    Public PROJECTFULLNAME As String = "PROJECTFULLNAME"
    Public ASSIGNEDTOWORKFLOWSTATUSID As String = "ASSIGNEDTOWORKFLOWSTATUSID"
    Public WORKFLOWTYPEID As String = "WORKFLOWTYPEID"
    Public PROJECTCOMPLEXITYID As String = "PROJECTCOMPLEXITYID"
    Public CLIENTID As String = "CLIENTID"
    Public HASNOPARENTPROJECT As String = "HASNOPARENTPROJECT"
    Public ISACTIVE As String = "ISACTIVE"
    Public FRONTLOADERUID As String = "FRONTLOADERUID"
    Public PROJECTCOMPLEXITYNAME As String = "PROJECTCOMPLEXITYNAME"

End Module
End Namespace
