Namespace DAL.Silos.WorkflowStatus_SortOrder

	''' <summary>
	''' Clears the cached lists that depend on process data, so each is reloaded on its next request
	''' instead of serving stale rows.
	''' </summary>
	Public Class CacheExpiry

		''' <summary>
		''' A new cache that holds process-related data must be added here, or it keeps old rows
		''' until its own expiry.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()

            ' These calls are independent of each other. None reads another's cache, so their
            ' order does not matter.
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList)
            ' Each line passes one data-layer type's CacheItemList, reached by type name through
            ' Helpers.RENNONOR.DataLayer, to Extensions.Clear. The entries are kept in
            ' alphabetical order by type name, so a new cache can be slotted in where it sorts and
            ' a missing one is easy to spot.
            Extensions.Clear(Helpers.RENNONOR.DataLayer.DBUser_Search.CacheItemList)
            ' The single-record type and its list variants each have their own CacheItemList, so
            ' each is cleared separately. Clearing only Project would leave Project_List and the
            ' other Project_ lists still returning their old rows.
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_ChildList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList)
            ' The KPI and pipeline performance caches come in detail and summary pairs. Each half
            ' of a pair is cleared on its own line, so dropping one line would let a summary and
            ' its detail list disagree until the skipped one expires.
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_FileholderList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_HasWorkFlowTypeChangedCount.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_List.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleSummaryList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceSummaryList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_RelatedList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Project_SimpleList.CacheItemList)
            ' Actions, efficiency, quality and timesheet data each follow the same pattern: the
            ' base type first, then its list, report and count variants.
            Extensions.Clear(Helpers.RENNONOR.DataLayer.ProjectAction.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.ProjectAction_List.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.ProjectEfficiency.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)
            ' Like the project group, the quality group mixes single-record, list and count
            ' caches. All of them must go for a reload to be complete.
            Extensions.Clear(Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList)
            ' Set right after the quality count cache is cleared, so the menu count is read again
            ' along with it.
            Helpers.RENNONOR.IsRefreshMenuCount = True
            ' Nothing in this sub ever sets IsRefreshMenuCount back to False. Calling it twice
            ' leaves the flag True, just as calling it once does.
            Extensions.Clear(Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList)
            ' Timesheet caches are cleared here alongside the project caches, so a process change
            ' also reloads timesheet rows on their next request.
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.WorkflowAction.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheItemList)
            Extensions.Clear(Helpers.RENNONOR.DataLayer.WorkflowStatus.CacheItemList)
            ' The sub has no error handling. If any Extensions.Clear call above throws, every
            ' later line is skipped. A failure before the menu flag line also leaves
            ' IsRefreshMenuCount unset.
            Extensions.Clear(Helpers.RENNONOR.DataLayer.WorkflowStatus_SimpleList.CacheItemList)

        End Sub

	End Class

End Namespace
