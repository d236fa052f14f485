' Clears the cached project efficiency and project quality query results after a save, so that
' later reads go back to the database instead of returning stale rows. ExpireSaveRelatedCache
' passes each cache list held on RENNONOR.DataLayer to the generic Clear helper, one typed call
' per list. Partway through, it also sets the menu-count refresh flag. The calls are independent
' of one another, so adding a new list means adding one more Clear line with its matching
' CacheItem type.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ProjectEfficiency
Public Class CacheExpiry

	Public Shared Sub ExpireSaveRelatedCache()

		Clear(Of Client_ProjectEfficienyList.CacheItem)(RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList)
		Clear(Of Project_PipelinePerformanceByTeamRoleList.CacheItem)(RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
		Clear(Of Project_PipelinePerformanceByTeamRoleSummaryList.CacheItem)(RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleSummaryList.CacheItemList)
		' Inside this namespace, the unqualified CacheItem resolves to
		' ProjectEfficiency.CacheItem, the single-key item type declared alongside this class.
		Clear(Of CacheItem)(RENNONOR.DataLayer.ProjectEfficiency.CacheItemList)
		Clear(Of ProjectEfficiency_ByClientList.CacheItem)(RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
		Clear(Of ProjectEfficiency_ByProjectList.CacheItem)(RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
		Clear(Of ProjectEfficiency_ByTeamMemberList.CacheItem)(RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
		Clear(Of ProjectEfficiency_List.CacheItem)(RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList)
		Clear(Of ProjectEfficiency_TeamMemberPerformanceList.CacheItem)(RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)
		Clear(Of ProjectQuality.CacheItem)(RENNONOR.DataLayer.ProjectQuality.CacheItemList)
		Clear(Of ProjectQuality_ByAssessorList.CacheItem)(RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
		Clear(Of ProjectQuality_ByTeamMemberList.CacheItem)(RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
		Clear(Of ProjectQuality_ByTeamMemberRoleList.CacheItem)(RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
		Clear(Of ProjectQuality_Count.CacheItem)(RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList)

		' The flag is raised right after the ProjectQuality_Count cache is cleared, and it is set
		' whether or not that list held any items.
		RENNONOR.IsRefreshMenuCount = True

		Clear(Of ProjectQuality_List.CacheItem)(RENNONOR.DataLayer.ProjectQuality_List.CacheItemList)
		Clear(Of ProjectQuality_ReportList.CacheItem)(RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList)
		Clear(Of ProjectQuality_ToDoList.CacheItem)(RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList)

	End Sub

End Class
End Namespace
