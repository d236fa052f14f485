Namespace DAL.Silos.ProjectEfficiency_TeamMemberPerformanceList
''' <summary>
''' The IDs this silo names Settings: DBProcData IDs of its procedures (usp_GetProjectEfficiency_TeamMemberPerformanceList) for
''' GetQueryTimeout, GetCacheExpiryMins, GetMaxRows, DBWebCacheExpiry.Save and the change log.
''' </summary>
Friend Class Settings
    Friend Enum Database
        ProjectEfficiencyDB = 20780
    End Enum
End Class
End Namespace
