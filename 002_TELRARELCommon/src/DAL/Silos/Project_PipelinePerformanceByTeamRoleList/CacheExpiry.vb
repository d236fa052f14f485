' Declares an empty class with no members, fields or state.
Namespace DAL.Silos.Project_PipelinePerformanceByTeamRoleList
    Public Class CacheExpiry

    End Class
End Namespace
