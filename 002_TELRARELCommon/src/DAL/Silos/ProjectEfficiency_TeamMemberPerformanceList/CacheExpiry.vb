' Declares this silo's CacheExpiry class, which defines no members.
Namespace DAL.Silos.ProjectEfficiency_TeamMemberPerformanceList
    Public Class CacheExpiry
    End Class
End Namespace
