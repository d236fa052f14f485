Namespace DAL.Silos.WorkflowStatus
    ''' <summary>
    ''' Empties every cache that may hold rows built from workflow status data, so no cached list
    ''' keeps showing a status as it was before a change.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' Runs after a status is saved. The list must stay identical to ExpireDeleteRelatedCache.
        ''' A cache added to only one of them keeps stale rows after the other operation. No call is
        ''' guarded, so if one Clear throws, every cache after it is left as it was.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

            ' Each type argument names the same silo as the list passed with it. Keep the two in
            ' step when adding or moving a line.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Client_ProjectEfficienyList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList)
            ' Apart from Client_ProjectEfficienyList above, DBUser_Search is the only silo cleared
            ' here whose name is not built on Project, Timesheet or Workflow. It is still on both
            ' lists, so dropping it from one method alone breaks the match that the summaries
            ' require.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.DBUser_Search.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Search.CacheItemList)
            ' Every Project silo is cleared, including the KPI, pipeline and summary forms and the
            ' single-value counts. Any of them may have been built from status data.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project.CacheItemList)
            ' The twenty Project clears run in name order, from the base Project cache on the line
            ' above to Project_SimpleList. Each base silo comes before its underscore forms, so
            ' reading the two methods side by side shows any line that is missing from one of
            ' them.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_AtRiskList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList)
            ' The call passes only the list and no project or status key. Child and related lists
            ' are therefore cleared whole, and there is no way here to drop only the rows a given
            ' status touched.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_ChildList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_ChildList.CacheItemList)
            ' Both the current simple list here and the plain simple list at the end of this group
            ' are cleared. Each has its own CacheItem type and list, so one call never reaches the
            ' other's rows.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_CurrentSimpleList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList)
            ' The three DIHKPI silos sit together in name order: the complexity summary, the plain
            ' list and the summary list. Adding a fourth DIHKPI form means one new line here and
            ' the same line, in the same place, in the delete method.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList)
            ' This plain DIHKPI list is a separate silo from the summaries beside it. Each call
            ' touches only the list it is given, so clearing a summary leaves this list's rows in
            ' place.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceSummaryList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList)
            ' The four DIRKPI silos follow the DIHKPI ones, H before R. The two team member forms
            ' come ahead of the plain and summary forms, which keeps the name order.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_DIRKPIPerformanceByTeamMemberList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_DIRKPIPerformanceList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList)
            ' The DIRKPI summary list ends the KPI forms. It is the fourteenth call in the method,
            ' counting the two before this group.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_DIRKPIPerformanceSummaryList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList)
            ' Project_FileholderList carries no performance term in its name, yet it is still a
            ' Project silo and is listed here for the same reason as the rest of the group.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_FileholderList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_FileholderList.CacheItemList)
            ' This is one of the single-value counts named in the block comment. It is passed as a
            ' CacheItemList like the others, so the same generic Clear handles it and no separate
            ' reset to a number is needed.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_HasWorkFlowTypeChangedCount.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_HasWorkFlowTypeChangedCount.CacheItemList)
            ' Project_List is still cleared even though the base Project cache was cleared at the
            ' head of this group. The two silos keep separate lists, so neither call reaches the
            ' other's rows.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_List.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_List.CacheItemList)
            ' The four pipeline forms run in name order: by team role, its summary, the plain list
            ' and the plain summary. Each one has a line in the same position in the delete
            ' method.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_PipelinePerformanceByTeamRoleList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_PipelinePerformanceByTeamRoleSummaryList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleSummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_PipelinePerformanceList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList)
            ' The pipeline summary list is the last of the performance forms. Only the related and
            ' simple lists remain in the Project group after it.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_PipelinePerformanceSummaryList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceSummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_RelatedList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_RelatedList.CacheItemList)
            ' Project_SimpleList closes the Project group. It is the twentieth Project clear and
            ' the twenty-second call in the method.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_SimpleList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_SimpleList.CacheItemList)
            ' Project action and project efficiency caches follow. They sit on top of projects, so
            ' they are cleared with them.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectAction.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectAction.CacheItemList)
            ' ProjectAction_List follows the base ProjectAction cache. These two action silos are
            ' the twenty-third and twenty-fourth calls.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectAction_List.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectAction_List.CacheItemList)
            ' Six ProjectEfficiency silos follow, running from this base cache through
            ' ProjectEfficiency_TeamMemberPerformanceList: the base first, then its five list
            ' forms.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectEfficiency.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency.CacheItemList)
            ' The by-client efficiency list is a different silo from Client_ProjectEfficienyList,
            ' which is cleared at the very top. Each has its own type and list and so needs its
            ' own line.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByClientList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByProjectList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByTeamMemberList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectEfficiency_List.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList)
            ' This is the last efficiency cache. Once it returns, thirty calls have run, all of
            ' them before the quality block and the menu flag.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectEfficiency_TeamMemberPerformanceList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)
            ' The quality caches are cleared in full, including the count that backs the menu
            ' figures.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectQuality.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList)
            ' Eight ProjectQuality silos are cleared in total. Five, from the base cache through
            ' the count, come before the menu flag, and three come after it.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
            ' The count cache is the thirty-fifth clear. The refresh flag is set only after this
            ' call returns, so a throw here or in any earlier call leaves the flag at whatever
            ' value it had before.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectQuality_Count.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList)
            ' Emptying the count cache does not refresh figures the menu already shows; this flag
            ' asks for them. It is set before the remaining clears, so it stays set even if one of
            ' them throws.
            TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
            ' Worked case: the flag is set after 35 of the 44 clears. If this ProjectQuality_List
            ' call throws, the flag is already True, but the eight calls after this one are never
            ' reached.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectQuality_List.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList)
            ' The report list is cleared after the flag, like the plain list above it, so the flag
            ' does not depend on this call succeeding.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList)
            ' ProjectQuality_ToDoList is the last of the quality caches and the thirty-eighth call
            ' overall.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectQuality_ToDoList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList)
            ' Timesheet caches are included on both save and delete.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Timesheet.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList)
            ' Timesheet_List follows the base Timesheet cache. These are the thirty-ninth and
            ' fortieth calls.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Timesheet_List.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList)
            ' Workflow action caches are cleared just before this silo's own caches.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.WorkflowAction.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.WorkflowAction.CacheItemList)
            ' WorkflowAction_SimpleList closes the action pair as the forty-second call. Only the
            ' two WorkflowStatus clears remain after it.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.WorkflowAction_SimpleList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheItemList)
            ' The unqualified CacheItem here is this silo's WorkflowStatus.CacheItem, so this call
            ' empties the status cache itself.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.WorkflowStatus.CacheItemList)
            ' The simple list silo has its own CacheItem type and its own list, so it needs a
            ' separate call.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.WorkflowStatus_SimpleList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.WorkflowStatus_SimpleList.CacheItemList)

        End Sub

        ''' <summary>
        ''' Runs after a status is deleted. It clears the same caches in the same order as
        ''' ExpireDeleteRelatedCache's sibling, ExpireSaveRelatedCache. A removed status can sit in
        ''' as many cached lists as a changed one. An exception from any Clear stops the rest.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            ' Each line must pair a silo's CacheItem type with that silo's list, as in the save
            ' method.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Client_ProjectEfficienyList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList)
            ' As on save, this runs 44 clears with no branch or condition. Nothing about the
            ' deleted status is passed in, so the same caches are cleared whatever was removed.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.DBUser_Search.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Search.CacheItemList)
            ' The Project group starts here and runs through Project_SimpleList. It has twenty
            ' lines in the same order as on save.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_AtRiskList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_ChildList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_ChildList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_CurrentSimpleList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList)
            ' The DIHKPI and DIRKPI forms keep the save method's name order. Comparing the two
            ' methods line by line therefore shows any silo that was added to only one side.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceSummaryList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_DIRKPIPerformanceByTeamMemberList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_DIRKPIPerformanceList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_DIRKPIPerformanceSummaryList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_FileholderList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_FileholderList.CacheItemList)
            ' The single-value workflow type count is cleared here just as on save, passed as a
            ' list like every other silo.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_HasWorkFlowTypeChangedCount.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_HasWorkFlowTypeChangedCount.CacheItemList)
            ' Project_List and the base Project cache hold separate lists. Removing either call
            ' leaves that list's rows in place, even when the other is cleared.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_List.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_PipelinePerformanceByTeamRoleList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_PipelinePerformanceByTeamRoleSummaryList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleSummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_PipelinePerformanceList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_PipelinePerformanceSummaryList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceSummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_RelatedList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_RelatedList.CacheItemList)
            ' This ends the Project group at the twenty-second call, matching the save method.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Project_SimpleList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_SimpleList.CacheItemList)
            ' The action and efficiency silos follow, two and six lines, which brings the count to
            ' thirty before the quality block.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectAction.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectAction.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectAction_List.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectAction_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectEfficiency.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByClientList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByProjectList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByTeamMemberList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectEfficiency_List.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectEfficiency_TeamMemberPerformanceList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)
            ' The quality block starts here. Five silos, up to ProjectQuality_Count, are cleared
            ' before the refresh flag and three after it.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectQuality.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
            ' The count clear is the thirty-fifth call. If it or any earlier call throws, the flag
            ' assignment below is never reached and the flag keeps its prior value.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectQuality_Count.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList)
            ' This is set before the later clears, as on save, so the menu counts are rebuilt even
            ' if a following Clear fails.
            TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
            ' If this call throws, the flag is already True, but the eight calls after this one
            ' are never reached. This is the same split as on save.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectQuality_List.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList)
            ' The to-do list ends the quality block at the thirty-eighth call. The timesheet pair
            ' after it keeps this method in step with save.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.ProjectQuality_ToDoList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Timesheet.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.Timesheet_List.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.WorkflowAction.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.WorkflowAction.CacheItemList)
            ' The workflow action pair, calls forty-one and forty-two, is cleared before the
            ' status caches, in the same place as on save.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.WorkflowAction_SimpleList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheItemList)
            ' This clears this silo's own status cache. It is placed as on save, next to the
            ' simple list cleared below.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.WorkflowStatus.CacheItemList)
            ' This is the final call. When it returns, every one of the 44 caches named in this
            ' method has been passed to Clear, and the menu flag has been set.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of TELRAREL.Common.DAL.Silos.WorkflowStatus_SimpleList.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.WorkflowStatus_SimpleList.CacheItemList)

        End Sub

    End Class

End Namespace
