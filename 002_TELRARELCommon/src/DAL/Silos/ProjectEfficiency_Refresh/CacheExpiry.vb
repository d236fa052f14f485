' Empties the cached result lists of seventeen data-layer objects from the ProjectEfficiency and
' ProjectQuality families in one call, leaving each with no cached entries. It also sets
' RENNONOR.IsRefreshMenuCount partway through the sequence. The routine takes no arguments and
' keeps no state of its own; it acts only on the shared objects held by RENNONOR.DataLayer.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ProjectEfficiency_Refresh
    Public Class CacheExpiry
#Region " Function to clear all ProjectEfficiency Data "
        Public Shared Sub ExpireProcessRelatedCache()
            ' This function clears data from the ProjectEfficiency Repositories all at once.
            ' Good when the underlying data has changed due to system updates or data loads.
            ' Call this subroutine when at that point in time.

            RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear()
            ' The two pipeline-performance lists are cleared alongside the efficiency lists, so
            ' they are reset together.
            RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleSummaryList.CacheItemList.Clear()
            ' ProjectEfficiency and ProjectQuality themselves are cleared as well as their list
            ' and by-X variants.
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
            ' The menu-count refresh flag is raised right after the ProjectQuality_Count cache is
            ' emptied.
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()
        End Sub
#End Region
    End Class
End Namespace
