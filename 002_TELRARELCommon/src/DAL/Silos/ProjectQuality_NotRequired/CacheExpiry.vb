' Empties the cache lists held by a set of RENNONOR.DataLayer objects covering projects, project
' efficiency, project quality and timesheets, so that none of their earlier cached results remain.
' The single shared method takes no arguments and returns nothing. It also raises the
' RENNONOR.IsRefreshMenuCount flag partway through the sequence.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.DAL.Silos
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ProjectQuality_NotRequired

  Public Class CacheExpiry
    ''' <summary>
    ''' Clearing runs in a fixed order. Calling it twice is harmless, since clearing an already
    ''' empty list leaves it empty.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

      ' Each Clear empties the list on a RENNONOR.DataLayer member. If any call throws, the lines
      ' after it do not run, and the caches further down keep their items.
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
      ' The flag is set inside the sequence rather than at the end, so it is already raised if one
      ' of the later Clear calls throws.
      RENNONOR.IsRefreshMenuCount = True
      RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
      RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
      RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()
      ' Timesheet caches are cleared along with the project ones.
      RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
      RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()

    End Sub

  End Class


End Namespace
