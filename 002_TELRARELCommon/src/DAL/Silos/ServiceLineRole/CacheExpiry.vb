' Discards the cached query results held by many data-layer silos, so their next reads go back to
' the database instead of returning stale rows. Its single shared method clears each silo's
' CacheItemList through RENNONOR.DataLayer, one after another, with no filtering by key or expiry.
' Along the way it raises RENNONOR.IsRefreshMenuCount. The class keeps no state of its own, and an
' exception from one Clear leaves every list after it untouched.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ServiceLineRole

    Public Class CacheExpiry

        ''' <summary>
        ''' Every list is emptied outright rather than trimmed by ExpiryDateTime, so even items that
        ''' have not expired are dropped and must be rebuilt on their next request.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_ChildList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_FileholderList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_RelatedList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()
            ' The flag is set between clearing ProjectQuality_Count and ProjectQuality_List, and
            ' this method only ever sets it to True and never resets it.
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()
            ' ServiceLineRole's own cache is cleared here too, so its cached rows are refetched
            ' like the others.
            RENNONOR.DataLayer.ServiceLineRole.CacheItemList.Clear()
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
            RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
