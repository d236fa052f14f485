' Declares an empty CacheExpiry class for this cache.
Namespace DAL.Silos.Project_PipelinePerformanceByTeamRoleSummaryList

    Public Class CacheExpiry


    End Class

End Namespace
