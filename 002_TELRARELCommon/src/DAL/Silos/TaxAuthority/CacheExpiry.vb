' Invalidates cached data-layer result lists after a tax authority record changes, by passing each
' affected CacheItemList to the imported Clear helper. There are two entry points, one for saves
' and one for deletes. Both clear the same project, client, efficiency, quality, project type,
' timesheet and tax authority lists, and the delete path also clears three extension-type lists.
' Both set RENNONOR.IsRefreshMenuCount partway through, right after the quality count list. The
' calls run strictly in sequence with no error handling, so an exception from any Clear leaves
' every later list, and possibly the flag, untouched.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxAuthority

    Public Class CacheExpiry


        ''' <summary>
        ''' Runs after a save and makes 44 Clear calls. That is the delete path's 47 without
        ''' ExtensionType, ExtensionType_ExtensionDate and ProjectTypeExtensionType. If another
        ''' cached list comes to depend on tax authority data, add it to both methods in the same
        ''' position so the two paths stay aligned.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' Entries are in alphabetical order of the type name, so this list can be compared
            ' line by line with the one in ExpireDeleteRelatedCache.
            Clear(RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList)
            Clear(RENNONOR.DataLayer.ClientExtensionType.CacheItemList)
            Clear(RENNONOR.DataLayer.ClientExtensionType_ByProjectID.CacheItemList)
            Clear(RENNONOR.DataLayer.ClientExtensionType_List.CacheItemList)
            Clear(RENNONOR.DataLayer.DBUserTeamRole.CacheItemList)
            Clear(RENNONOR.DataLayer.LegacyProject.CacheItemList)
            Clear(RENNONOR.DataLayer.LegacyProject_List.CacheItemList)
            Clear(RENNONOR.DataLayer.Project.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_AtRiskList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_ChildList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_FileholderList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_HasWorkFlowTypeChangedCount.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_List.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_RelatedList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_SimpleList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectEfficiency.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectQuality.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList)

            ' This is set only after ProjectQuality_Count has been passed to Clear, so the quality
            ' count list is already cleared when the flag goes up. If an earlier Clear throws,
            ' this line is never reached and the flag keeps its previous value.
            RENNONOR.IsRefreshMenuCount = True

            Clear(RENNONOR.DataLayer.ProjectQuality_List.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectType.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectType_SimpleList.CacheItemList)
            ' The silo's own TaxAuthority list is cleared alongside the lists of the types listed
            ' around it.
            Clear(RENNONOR.DataLayer.TaxAuthority.CacheItemList)
            Clear(RENNONOR.DataLayer.Timesheet.CacheItemList)
            Clear(RENNONOR.DataLayer.Timesheet_List.CacheItemList)

        End Sub

        ''' <summary>
        ''' Runs after a delete. It follows the same sequence as the save path plus the three
        ''' extension-type lists, for 47 Clear calls in total.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            Clear(RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList)
            Clear(RENNONOR.DataLayer.ClientExtensionType.CacheItemList)
            Clear(RENNONOR.DataLayer.ClientExtensionType_ByProjectID.CacheItemList)
            Clear(RENNONOR.DataLayer.ClientExtensionType_List.CacheItemList)
            Clear(RENNONOR.DataLayer.DBUserTeamRole.CacheItemList)
            ' Present only in the delete path, together with the next line and
            ' ProjectTypeExtensionType further down.
            Clear(RENNONOR.DataLayer.ExtensionType.CacheItemList)
            Clear(RENNONOR.DataLayer.ExtensionType_ExtensionDate.CacheItemList)
            Clear(RENNONOR.DataLayer.LegacyProject.CacheItemList)
            Clear(RENNONOR.DataLayer.LegacyProject_List.CacheItemList)
            Clear(RENNONOR.DataLayer.Project.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_AtRiskList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_ChildList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_FileholderList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_HasWorkFlowTypeChangedCount.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_List.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_RelatedList.CacheItemList)
            Clear(RENNONOR.DataLayer.Project_SimpleList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectEfficiency.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectQuality.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList)

            ' Same placement as in the save path: the flag is raised right after the quality count
            ' list is cleared and before the remaining quality, project type, tax authority and
            ' timesheet lists.
            RENNONOR.IsRefreshMenuCount = True

            Clear(RENNONOR.DataLayer.ProjectQuality_List.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectType.CacheItemList)
            Clear(RENNONOR.DataLayer.ProjectType_SimpleList.CacheItemList)
            ' This is the third list that the save path does not clear.
            Clear(RENNONOR.DataLayer.ProjectTypeExtensionType.CacheItemList)
            Clear(RENNONOR.DataLayer.TaxAuthority.CacheItemList)
            Clear(RENNONOR.DataLayer.Timesheet.CacheItemList)
            ' This is the last call. Because nothing here catches exceptions, a failure in any
            ' earlier Clear leaves the timesheet lists with their cached contents.
            Clear(RENNONOR.DataLayer.Timesheet_List.CacheItemList)

        End Sub

    End Class

End Namespace
