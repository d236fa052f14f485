' Empties the cache list of every data-layer entry tied to the workflow process, so the next read
' of any of them loads fresh rows from the database instead of returning cached ones. Each entry's
' CacheItemList is cleared on its own, and nothing is reloaded here; reloading waits until a
' caller next asks for data. API.Get for WorkflowAction_SimpleList shows the effect: an empty list
' yields no match, so MasterData stays Nothing and the stored procedure runs again. A refresh flag
' for menu counts is also raised along the way.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers.Extensions

Namespace DAL.Silos.WorkflowAction_Refresh

    Public Class CacheExpiry
        ''' <summary>
        ''' Takes no arguments and returns nothing; callers run it after a workflow change so later
        ''' reads of these entries cannot return rows cached before that change.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()

            'Call the CacheExpiry function for all Procs in the process
            RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_FileholderList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_HasWorkFlowTypeChangedCount.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_PipelinePerformanceSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectAction.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectAction_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()
            ' The menu-count refresh flag is only set here, never read; it is raised alongside the
            ' ProjectQuality clears so whatever reads it knows the counts are stale.
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()
            RENNONOR.DataLayer.WorkflowAction.CacheItemList.Clear()
            RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.WorkflowStatus.CacheItemList.Clear()
            RENNONOR.DataLayer.WorkflowStatus_SimpleList.CacheItemList.Clear()

        End Sub
    End Class


End Namespace
