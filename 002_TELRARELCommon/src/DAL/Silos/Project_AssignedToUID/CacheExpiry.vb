' Clears cached query results held by other data-layer silos after a project's assigned user is
' saved. Each clear empties a silo's whole CacheItemList, so the next request in that silo goes
' back to the database. Besides the clears, it sets a flag on the shared helper asking for the
' menu count to be refreshed. The sub is shared and takes no arguments, and Save calls it from its
' Finally block, so it runs whether or not the save succeeded.
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.Project_AssignedToUID

Public Class CacheExpiry

#Region "Expiry Functions"

  ''' <summary>
  ''' Clearing rather than filtering drops every cached entry in those silos, including ones
  ''' unrelated to the saved project.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()
    'Clear all Project_AssignedToUID cache related to other silos
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_HasWorkFlowTypeChangedCount.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleSummaryList.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceSummaryList.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectAction.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectAction_List.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()
    ' Unlike the surrounding lines this touches no cache; it only raises the menu-count refresh
    ' flag.
    TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
    TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()
  End Sub

#End Region

End Class
End Namespace
