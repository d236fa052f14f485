' Empties cached result lists held by the DataLayer entries under Common.Helpers.RENNONOR so that
' the next reads cannot be served from them. There is one routine for the save path and one for
' the delete path. Both are parameterless shared subs that pass each entry's CacheItemList to
' Extensions.Clear in turn and set the IsRefreshMenuCount flag partway through. The delete routine
' clears the same 59 lists as the save routine plus three more, ExtensionType,
' ProjectTypeEfficiency and ProjectTypeExtensionType, for 62 in all. Nothing is returned, and the
' only state touched is those lists and that one flag.
Namespace DAL.Silos.ProjectType
''' <summary>
''' The class has no fields and both members are Shared with no arguments, so callers need no
''' instance and cannot narrow a call to one record or one list. Every call clears the whole set of
''' lists named in that routine, whatever was actually saved or deleted.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Expires the cache items.
    ''' Passes through all the silos that are related. This is because a save will generally refresh all related silo's objects
    ''' Often the silos passed through are related to this silo but from a different context.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

        ' Each line hands one entry's CacheItemList to Extensions.Clear, and no call reads
        ' anything another call produced, so each list is emptied independently. The entries run
        ' in near alphabetical order by member name, which lets this block be compared line by
        ' line with the matching block in ExpireDeleteRelatedCache.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ClientExtensionType_ByProjectID.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ClientPrice_PrevYear.CacheItemList)
        ' DBUser_Search is cleared here as well, so the save path also drops a cache that sits
        ' outside the Client, Project, ProjectQuality, TaxReturn and Timesheet groups.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.DBUser_Search.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.EngagementLetter.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.EngagementLetter_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList)
        ' Single-item caches and their _List counterparts are cleared as pairs, for example
        ' LegacyProject with LegacyProject_List, Project with Project_List, and ProjectAction with
        ' ProjectAction_List. Removing one line of a pair would leave the other still holding its
        ' previous entries.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList)
        ' Project_ChildList and Project_RelatedList are emptied on every save, together with the
        ' other Project lists.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_ChildList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList)
        ' The seven KPI performance lists from here through Project_DIRKPIPerformanceSummaryList
        ' are all cleared on each call. None is skipped depending on what changed, because the sub
        ' receives nothing it could use to choose.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_FileholderList.CacheItemList)
        ' Project_HasWorkFlowTypeChangedCount holds a count rather than a list of records, yet it
        ' is emptied through the same CacheItemList and Clear call as the list caches.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_HasWorkFlowTypeChangedCount.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_RelatedList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_SimpleList.CacheItemList)
        ' ProjectAction and ProjectAction_List form another single-and-list pair that is cleared
        ' together.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectAction.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectAction_List.CacheItemList)
        ' The six ProjectEfficiency entries from here through
        ' ProjectEfficiency_TeamMemberPerformanceList are cleared as a block, alongside
        ' Client_ProjectEfficienyList at the top.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)
        ' ProjectPrice is cleared here next to ClientPrice, ClientPrice_List and
        ' ClientPrice_PrevYear above.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectPrice.CacheItemList)
        ' The ProjectQuality group is split by the flag assignment below: ProjectQuality through
        ' ProjectQuality_Count are cleared before it, and ProjectQuality_List through
        ' ProjectQuality_ToDoList after it.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList)
        ' IsRefreshMenuCount is set after ProjectQuality_Count is cleared and before the remaining
        ' clears. Nothing here resets it to False. If any Clear call above throws, the exception
        ' leaves this sub, the flag stays as it was, and every later list keeps its entries.
        Common.Helpers.RENNONOR.IsRefreshMenuCount = True
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList)
        ' ProjectType and ProjectType_SimpleList are cleared on save, but ProjectTypeEfficiency
        ' and ProjectTypeExtensionType are not. Only ExpireDeleteRelatedCache empties those two,
        ' along with ExtensionType.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectType.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectType_SimpleList.CacheItemList)
        ' The eight TaxReturn entries from here through TaxReturn_TermsConsent are cleared on
        ' every save.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList)
        ' Timesheet and Timesheet_List are the last single-and-list pair in this routine.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList)
        ' This is the last clear. Because the sub has no exception handling, reaching the end
        ' means all 59 Clear calls returned. A call that throws stops the routine at that line.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList)

    End Sub

    ''' <summary>
    ''' Expires the cache items.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()

        ' The first nine calls, through EngagementLetter_SimpleList, match the save routine one
        ' for one. The first difference is ExtensionType, directly below. Keep the two blocks in
        ' the same order so the differences stay easy to spot.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ClientExtensionType_ByProjectID.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ClientPrice_PrevYear.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.DBUser_Search.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.EngagementLetter.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.EngagementLetter_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList)
        ' ExtensionType is cleared only on the delete path. A save through ExpireSaveRelatedCache
        ' leaves this list as it is.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ExtensionType.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList)
        ' The Project block from here through Project_SimpleList is the same as in the save
        ' routine, including Project_HasWorkFlowTypeChangedCount and the seven KPI performance
        ' lists.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_ChildList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_FileholderList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_HasWorkFlowTypeChangedCount.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_RelatedList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_SimpleList.CacheItemList)
        ' ProjectAction, the six ProjectEfficiency entries and ProjectPrice follow in the same
        ' order as in ExpireSaveRelatedCache.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectAction.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectAction_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectPrice.CacheItemList)
        ' As on the save path, ProjectQuality through ProjectQuality_Count are cleared before the
        ' flag is set.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList)
        ' The flag is set at the same point as in the save routine, between ProjectQuality_Count
        ' and ProjectQuality_List. An exception from any earlier Clear call leaves it unset and
        ' every later list untouched.
        Common.Helpers.RENNONOR.IsRefreshMenuCount = True
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList)
        ' ProjectType and ProjectType_SimpleList are cleared here as on save. The two lines after
        ' them are the only ProjectType entries that this routine alone empties.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectType.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectType_SimpleList.CacheItemList)
        ' ProjectTypeEfficiency and ProjectTypeExtensionType, together with ExtensionType above,
        ' are the three additions that bring this routine to 62 calls against the save routine's
        ' 59. Adding one of these to ExpireSaveRelatedCache would make saves discard those lists
        ' too.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectTypeEfficiency.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectTypeExtensionType.CacheItemList)
        ' From here to the end the list again matches the save routine exactly: the eight
        ' TaxReturn entries, then Timesheet, Timesheet_List and TopData_TaxReturn.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList)
        ' This is the final clear. A new DataLayer cache must be added to each routine separately,
        ' because the two lists are written out in full and already differ by three entries.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList)

    End Sub

End Class
End Namespace
