Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ClientExtensionType
    ''' <summary>
    ''' Empties the caches of every silo whose data may depend on client extension types, so their
    ''' next Get reads from the database.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Call after a save. Clear drops every entry in each silo, not just the saved record's, so
        ''' every filter in these silos is reloaded.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' Thirty-seven silos are cleared here, in name order with an underscore sorting before
            ' a letter, which is why Client_ProjectEfficienyList comes before ClientExtensionType;
            ' keeping that order makes the line-for-line comparison with ExpireDeleteRelatedCache
            ' a side-by-side read.
            RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear()
            ' The single-record, by-project and list ClientExtensionType silos are cleared
            ' together, so once this method returns none of the three still holds rows read before
            ' the save.
            RENNONOR.DataLayer.ClientExtensionType.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientExtensionType_ByProjectID.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientExtensionType_List.CacheItemList.Clear()
            ' The Project silos run from here down to Project_SimpleList. Each is emptied whole,
            ' so the next read of any of them goes to the database whichever project the change
            ' touched.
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
            RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_RelatedList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_SimpleList.CacheItemList.Clear()
            ' These efficiency silos and Client_ProjectEfficienyList at the top are cleared in the
            ' same call, so per-client, per-project and per-team-member efficiency reads all
            ' reload together.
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
            ' Set just after ProjectQuality_Count is cleared. Keep it after that line so anything
            ' acting on the flag cannot find the old count still cached.
            RENNONOR.IsRefreshMenuCount = True
            ' These three quality silos are cleared after the flag is raised; only the
            ' ProjectQuality_Count clear is required to come before it.
            RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()
            ' Each Clear runs in turn with no error handling. If one throws, the exception reaches
            ' the caller and every silo listed after it keeps its entries, which here would leave
            ' both Timesheet silos populated.
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
            RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()
        End Sub

        ''' <summary>
        ''' Call after a delete. The list matches ExpireSaveRelatedCache line for line; a silo added
        ''' to one must be added to the other, or its cache keeps stale rows after that operation.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            ' No argument is needed because nothing here depends on the deleted record: the same
            ' thirty-seven silos are emptied for any delete, even one that removed no rows.
            RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientExtensionType.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientExtensionType_ByProjectID.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientExtensionType_List.CacheItemList.Clear()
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
            ' If any clear above this throws, the flag below is never set, so the menu count is
            ' not marked for refresh even though some silos were already emptied.
            RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()
            ' Kept after the ProjectQuality_Count clear for the same reason as in
            ' ExpireSaveRelatedCache.
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
            ' This is the last clear on the delete path. A silo appended after this line must also
            ' be appended after the Timesheet_List clear in ExpireSaveRelatedCache.
            RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
