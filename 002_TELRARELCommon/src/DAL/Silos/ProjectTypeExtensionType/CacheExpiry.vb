' Invalidates a wide set of cached data-layer lists covering projects, project efficiency, project
' quality, timesheets, clients and project and extension types. It does this by passing each
' list's CacheItemList to Helpers.Extensions.Clear. Both shared methods pass the same lists in the
' same order. Midway through, each also sets the shared RENNONOR.IsRefreshMenuCount flag to True.
' The class holds no state of its own; the only state touched is those static cache collections
' and that flag.
Option Explicit On
Option Infer On
Option Strict On

Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ProjectTypeExtensionType
    ''' <summary>
    ''' Holds only Shared methods, so callers invoke CacheExpiry.ExpireSaveRelatedCache or
    ''' ExpireDeleteRelatedCache directly without creating an instance.
    ''' </summary>
    Public Class CacheExpiry


#Region " Expire On Save Related Lists "
        ''' <summary>
        ''' Runs every Clear call in sequence with no error handling. If one call throws, the lists
        ''' after it keep their cached entries, and if that happens before the ProjectQuality_Count
        ''' step, IsRefreshMenuCount is left as it was.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' Lists outside the Project family, such as this client list and the extension-type
            ' lists that follow, are passed here as well, so the reset reaches beyond the
            ' ProjectTypeExtensionType silo itself.
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ClientExtensionType_ByProjectID.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ExtensionType.CacheItemList)
            ' The single-record Project cache and each Project_ list variant below are reset
            ' together, so none of them is left holding older entries than the rest.
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_AtRiskList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_ChildList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_FileholderList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_List.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_RelatedList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_SimpleList.CacheItemList)
            ' ProjectEfficiency and its five list variants are handed over as one consecutive
            ' group.
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectEfficiency.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectQuality.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList)
            ' This flag is set to True between the ProjectQuality_Count and ProjectQuality_List
            ' calls, and nothing in this class ever sets it back to False.
            RENNONOR.IsRefreshMenuCount = True
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectQuality_List.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList)
            ' ProjectType and the silo's own ProjectTypeExtensionType cache come near the end
            ' rather than first; no call in the sequence depends on another having run before it.
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectType.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectTypeExtensionType.CacheItemList)
            ' The two methods currently pass the identical set of lists, so a list added to one
            ' method is not picked up by the other.
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Timesheet.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Timesheet_List.CacheItemList)
        End Sub
#End Region

#Region " Expire On Delete Related Lists "
        ''' <summary>
        ''' Kept as a separate entry point from the save path, so the delete-time list set can
        ''' change without affecting save callers; at present the two methods are equal call for
        ''' call.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ClientExtensionType_ByProjectID.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ExtensionType.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_AtRiskList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_ChildList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_FileholderList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_List.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_RelatedList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Project_SimpleList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectEfficiency.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectQuality.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList)
            ' As in the save path, any exception from an earlier Clear call stops the method
            ' before this line, leaving the flag unchanged and the remaining lists untouched.
            RENNONOR.IsRefreshMenuCount = True
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectQuality_List.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectType.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.ProjectTypeExtensionType.CacheItemList)
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Timesheet.CacheItemList)
            ' Last call of the sequence; the method returns nothing, so callers get no signal of
            ' which lists were actually reset.
            Helpers.Extensions.Clear(RENNONOR.DataLayer.Timesheet_List.CacheItemList)
        End Sub
#End Region

    End Class
End Namespace
