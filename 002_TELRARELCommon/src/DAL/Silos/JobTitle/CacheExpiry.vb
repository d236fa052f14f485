Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.JobTitle

    ''' <summary>
    ''' Clears every cached list that can hold job title data, so the next read reloads them from
    ''' the database.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Called after a job title save. Whole lists are cleared rather than single items, because
        ''' any cached list may show the changed title.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' Each of the 27 lists is emptied in turn with no error handling, so if one Clear
            ' throws, the exception leaves this method and every list after it keeps its cached
            ' entries.
            RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_Internal.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()
            ' The job title list itself is one of the 27, so job titles read after a save are not
            ' served from the old list.
            RENNONOR.DataLayer.JobTitle.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear()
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
            ' Set beside the ProjectQuality_Count clear so the menu counts are reloaded along with
            ' it.
            RENNONOR.IsRefreshMenuCount = True
            ' The flag is set midway through the clears, so it is already raised even if one of
            ' the clears below throws and leaves those lists holding old entries.
            RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()
            RENNONOR.DataLayer.TeamLeave.CacheItemList.Clear()
            RENNONOR.DataLayer.TeamLeave_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TeamLeaveAllowance.CacheItemList.Clear()
            RENNONOR.DataLayer.TimesheetKPI_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TimesheetKPI_SummaryList.CacheItemList.Clear()
            ' DBUser_List breaks the alphabetical order the other lists follow. The delete method
            ' ends with the same line, so a list added here should go in the same place there to
            ' keep the two easy to compare.
            RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
        End Sub

        ''' <summary>
        ''' Clears the same lists as ExpireSaveRelatedCache. Keep the two in step when a dependent
        ''' cache is added to either one.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            ' These are the same 27 clears, line for line, with the flag in the same place as on
            ' the save path, so a delete leaves the caches in the same state as a save.
            RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_Internal.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.JobTitle.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear()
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
            ' As on the save path, the menu count flag is raised right after the count list is
            ' cleared and before the remaining nine lists are cleared.
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()
            RENNONOR.DataLayer.TeamLeave.CacheItemList.Clear()
            RENNONOR.DataLayer.TeamLeave_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TeamLeaveAllowance.CacheItemList.Clear()
            RENNONOR.DataLayer.TimesheetKPI_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TimesheetKPI_SummaryList.CacheItemList.Clear()
            ' Once this returns, all 27 lists are empty and refill only when next read. An
            ' exception from any earlier Clear skips this line and the ones before it that had not
            ' yet run.
            RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
        End Sub

    End Class
End Namespace
