Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Project_CalcTotals
''' <summary>
''' Clears the cached lists that a change through Project_CalcTotals makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Empties the cached list of each Project silo named below, so the next Get on any of them
    ''' finds no entry to match and runs its stored procedure again. Each list is cleared by its own
    ''' call, so their order does not matter.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.Project_CalcTotals.CacheItemList.Clear()
        RENNONOR.DataLayer.Project.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_AssignedToUID.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_ChildList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_Copy.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear()
        ' The KPI lists can answer a narrower request from a broader cached table, so one stale
        ' entry could feed many filtered results. Clearing removes those broader tables too.
        RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_FileholderList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_HasWorkFlowTypeChangedCount.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_List.CacheItemList.Clear()
        ' Entries go whether or not they have reached ExpiryDateTime, unlike the sweep at the
        ' start of each Get, which drops only past-due ones.
        RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleSummaryList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_PipelinePerformanceSummaryList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_RelatedList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_SimpleList.CacheItemList.Clear()
    End Sub
End Class
End Namespace
