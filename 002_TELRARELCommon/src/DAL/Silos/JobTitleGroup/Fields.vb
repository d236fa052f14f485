' String constants for job title group column names, each equal to its own name.
Namespace DAL.Silos.JobTitleGroup
    Public Module Fields
        Public JOBTITLEGROUPID As String = "JOBTITLEGROUPID"
        Public JOBTITLEGROUPNAME As String = "JOBTITLEGROUPNAME"
    End Module
End Namespace
