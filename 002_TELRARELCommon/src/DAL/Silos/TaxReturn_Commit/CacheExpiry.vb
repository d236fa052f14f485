Namespace DAL.Silos.TaxReturn_Commit
    ''' <summary>
    ''' Holds one shared routine and no instance state, so callers reach it through the class name
    ''' without creating an object. What the routine changes lives outside the class. That is the
    ''' shared CacheItemList of each data layer type under
    ''' TELRAREL.Common.Helpers.RENNONOR.DataLayer, plus the IsRefreshMenuCount flag on
    ''' TELRAREL.Common.Helpers.RENNONOR. One call therefore affects every caller that reads through
    ''' those types, not just the code that made the call. Apart from the final user and access
    ''' group, the lines run in name order, and that order decides whether a new line lands before
    ''' or after the flag.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Empties each cache below and raises the menu-count refresh flag. The routine takes no
        ''' client, project or return identifier, so it cannot limit the eviction to the records one
        ''' transfer touched. Each call drops every client's entries, and later reads go to the data
        ''' source while the caches refill. Call it only after the transfer has written its changes:
        ''' anything cached between this call and a later write is not cleared by it. There is no
        ''' Try block, so if any Clear throws, the routine stops there and every cache further down
        ''' keeps its entries. No lock is taken here, so code running at the same time can see some
        ''' caches already emptied and others still filled.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
            '' Expire cache for objects that are possibly change during tax return transfer to CCH
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Address.CacheItemList)
            ' Caches are cleared one list at a time, and nothing here finds them for itself. A
            ' data layer type whose data the transfer can change needs its own line in this
            ' routine. A type left out keeps what it held before the transfer, because this
            ' routine never touches it.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CalendarYear.CacheItemList)
            ' The export and import log caches are cleared together with their e-mail notification
            ' and suppression variants. That way no log view keeps entries from before this call
            ' while another has been emptied.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog.CacheItemList)
            ' The client export log and its notification list are two CacheItemList values, so
            ' each needs its own Clear. If this call throws after the line above returned,
            ' CCHClientExportLog is already empty and this list may still hold entries. Nothing
            ' from CCHTaxReturnExportLog down is touched, and the refresh flag is not set.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList)
            ' The tax return export log is a cache separate from the client export log two lines
            ' up. Emptying one leaves the other as it was, so one cannot stand for the pair.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList)
            ' Follows CCHTaxReturnExportLog the same way the client notification list follows its
            ' log. Because each pair sits on adjacent lines, a throw can leave at most one pair
            ' half cleared: the pairs above are both empty and the pairs below are both untouched.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList)
            ' The import log comes after both export logs. Unlike them, it is paired with a
            ' suppression cache rather than a notification list, and that cache is cleared on the
            ' next line.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnImportLog.CacheItemList)
            ' IsSuppressed holds its own entries apart from the import log above. Clearing the log
            ' alone would leave this cache answering with what it held before the call. It is the
            ' last of the log caches, and the change log set starts next.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnImportLog_IsSuppressed.CacheItemList)
            ' The item, list and report caches of the change log are cleared as a set. Clearing
            ' only one would let a fresh read of one view sit beside old entries in another.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog.CacheItemList)
            ' ChangeLog_List is emptied right after the single-item ChangeLog cache. A throw here
            ' leaves ChangeLog empty, this list and ChangeLog_ReportList possibly still filled,
            ' and every cache from Client onward untouched.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog_List.CacheItemList)
            ' ChangeLog_ReportList closes the change log set. Once it returns, all three change
            ' log caches are empty and control moves on to the client caches. No change log cache
            ' is touched again later in the routine.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog_ReportList.CacheItemList)
            ' For each entity, the single-item cache and every derived list, search, count and
            ' export cache is cleared separately. Clearing Client alone would leave Client_List,
            ' Client_Search and the other Client_ caches answering with rows from before the
            ' transfer.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList)
            ' Client_CCHExport and Client_ReadyToSendToCCH a few lines down are separate caches,
            ' and both are cleared in this pass. A read of one cannot come back fresh while the
            ' other still answers from before the call, once the routine has passed both lines.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_CCHExport.CacheItemList)
            ' Between the Client Clear two lines up and this one, a reader can get a fresh single
            ' client from the data source while Client_List still answers from its old entries.
            ' The two become consistent only after this line returns.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList)
            ' This client-side efficiency list is cleared here, far above the ProjectEfficiency
            ' caches. If any Clear between this line and ProjectEfficiency_ByClientList throws,
            ' this list is empty while ProjectEfficiency_ByClientList keeps its entries. The two
            ' views can then disagree until the routine runs again.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList)
            ' Client_ReadyToSendToCCH, like TaxReturn_ReadyToSendToCCH further down, is emptied
            ' here, so its next read is not served from entries made before this transfer.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList)
            ' Client_Search is cleared as a whole. Its entries are not matched against any search
            ' text here, so every cached search result goes, whatever terms produced it.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList)
            ' Client_TaxReturnReminderList is cleared in the Client block, well before the
            ' TaxReturn caches. A throw anywhere in between leaves this list empty while the
            ' TaxReturn caches still hold their entries.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList)
            ' Client_TeamMemberList ends the block of eight Client caches, counting Client itself.
            ' After it returns, no cache whose name begins with Client_ holds entries from before
            ' this call. The ClientExtensionType and ClientPrice caches that follow are still
            ' filled at that point.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList)
            ' The extension type caches, including ClientExtensionType_ByProjectID, are cleared as
            ' whole lists. There is no project id in this routine to clear a single entry.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientExtensionType.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientExtensionType_ByProjectID.CacheItemList)
            ' ClientExtensionType_List is the third of the three extension type caches. Clearing
            ' the item and by-project caches above does not empty it.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientExtensionType_List.CacheItemList)
            ' ClientPrice starts a block of three price caches: the item, the list and the
            ' previous-year cache. None of them is emptied by the ClientExtensionType lines above.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList)
            ' ClientPrice_PrevYear is dropped as well. After this call, a previous-year price is
            ' read again from the data source rather than served from an entry made before the
            ' transfer.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientPrice_PrevYear.CacheItemList)
            ' Only these four DBUser caches are cleared here; the other DBUser caches, with
            ' Permissions, SQLAccess and the SQLUser caches, are cleared at the end. If any Clear
            ' in between throws, these four are already empty while that final group still holds
            ' its entries.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Internal.CacheItemList)
            ' DBUser_Search follows DBUser_Internal. Like Client_Search, it is emptied whole, so
            ' every cached user search goes regardless of its terms.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Search.CacheItemList)
            ' DBUser_SimpleList is cleared here, while DBUser_List waits for the final group.
            ' Between those two points a reader can get a fresh simple list of users next to a
            ' full list still served from old entries.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList)
            ' DBUser_WebEmailVerify is cleared in this early group, but
            ' DBUser_IsVerifyEmailPending is cleared only in the final group. A throw anywhere
            ' between them leaves the first empty and the second filled.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList)
            ' EngagementLetter starts a block of four engagement letter caches: the item, the
            ' terms e-mail flag, the list and the simple list.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter.CacheItemList)
            ' The terms e-mail flag is cached apart from the letter itself. After this call it is
            ' read again, instead of keeping an answer cached before the transfer.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList)
            ' ExpenseType_ByTaxProperty is cleared in the same pass as the TaxProperty caches
            ' further down. Dropping either line from this routine leaves that cache with its
            ' entries from before the transfer.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExpenseType_ByTaxProperty.CacheItemList)
            ' LegacyProject and its list are cleared before the Project block. They are caches
            ' separate from Project and Project_List, so the Project lines below do not empty
            ' them.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList)
            ' Project and all its derived lists are dropped, including the KPI, pipeline,
            ' fileholder and related lists. Each summary list has its own CacheItemList, so
            ' clearing Project does not empty them, and each needs its own line.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project.CacheItemList)
            ' Project_AtRiskList begins seventeen Project_ caches cleared one after another,
            ' ending with Project_SimpleList. With Project itself, that makes eighteen project
            ' caches in this block, not counting ProjectAction and its list.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_ChildList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList)
            ' The DIH caches come as three: the by-project-complexity summary, the plain list and
            ' the summary list. Each is cleared on its own line.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList)
            ' The DIR caches are four: by team member, its summary, the plain list and the summary
            ' list. They are distinct from the three DIH caches above, and clearing one set leaves
            ' the other as it was.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList)
            ' Project_FileholderList is cleared whole. No fileholder is named here, so every
            ' fileholder's cached list goes.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_FileholderList.CacheItemList)
            ' This cache holds a count rather than rows. It is cleared in the same pass as the
            ' project lists, so a count from before the call is not served next to a list rebuilt
            ' after it.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_HasWorkFlowTypeChangedCount.CacheItemList)
            ' Project_List is cleared only after the KPI, fileholder and count caches above it.
            ' Until this line returns, a reader can get a fresh single project while the plain
            ' list still answers from old entries.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_List.CacheItemList)
            ' The pipeline caches are two, by team role and the plain list, each with its own
            ' CacheItemList.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList)
            ' Project_RelatedList and Project_ChildList are cleared apart, with the KPI,
            ' fileholder and pipeline caches between them. A throw in that stretch leaves the
            ' child list empty and the related list filled.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_RelatedList.CacheItemList)
            ' Project_SimpleList ends the eighteen project caches. ProjectAction and
            ' ProjectAction_List follow, and they are separate from every Project_ cache above.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_SimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectAction.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectAction_List.CacheItemList)
            ' ProjectEfficiency and its by-client, by-project, by-team-member and performance
            ' lists are separate caches. All six are cleared, so no grouping keeps figures from
            ' before the transfer.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList)
            ' This is the sixth efficiency cache and the last before ProjectQuality. After it
            ' returns, every cache named here that starts with ProjectEfficiency is empty.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)
            ' The ProjectQuality caches straddle the refresh flag. The item, by-assessor,
            ' by-team-member, by-role and count caches are cleared before the flag is raised; the
            ' list, report and to-do caches are cleared after it.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList)
            ' ProjectQuality_ByAssessorList begins the four grouped quality caches cleared before
            ' the flag: by assessor, by team member, by team member role, then the count.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
            ' Project_HasWorkFlowTypeChangedCount and this count cache are cleared before the
            ' refresh flag, but TaxReturn_QuestionScreenCount comes long after it. A throw in
            ' between leaves the flag set while that question screen count is still cached.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList)
            ' The refresh flag is raised partway through the list, not first or last. It is set
            ' only if every Clear above it returns. A Clear below it that throws leaves the flag
            ' set while those caches keep their entries. Moving this line changes which failures
            ' leave the menu counts and the caches out of step.
            TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
            ' These three ProjectQuality caches are cleared only after the menu refresh flag is
            ' already set. A throw here leaves the flag raised while these lists still hold
            ' entries.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList)
            ' ProjectQuality_List sorts after ProjectQuality_Count, and the flag line sits between
            ' them. A new ProjectQuality cache placed by name order lands before or after the flag
            ' depending on whether its name sorts before or after Count.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList)
            ' ProjectQuality_ToDoList is the last of eight ProjectQuality caches, five before the
            ' flag and three after it. Once it returns, the whole ProjectQuality set is empty and
            ' the flag is set.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList)
            ' From here the Tax detail caches follow. Each type comes with its own CodeGen, List,
            ' SimpleList or US and NonUS split caches. Every split has its own CacheItemList, so a
            ' split added to a data layer type needs its own line here as well.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.CacheItemList)
            ' The child tax credit caches here are emptied near the top of the Tax block. The
            ' return-level TaxReturn_AdvanceChildTaxCredit is cleared only in the TaxReturn block,
            ' so a throw between them leaves the two out of step.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_SimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony.CacheItemList)
            ' TaxAlimony has a CodeGen cache and four lists, split into paid and received, each
            ' with a simple form. That makes five caches besides TaxAlimony itself, each with its
            ' own Clear.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList)
            ' The received lists follow the paid lists. TaxReturn_AlimonyPaid and
            ' TaxReturn_AlimonyReceived are separate caches, cleared later in the TaxReturn block.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList)
            ' TaxCapitalGain begins four related families: the capital gain, its property, the
            ' property's improvements and its rental periods. Each family has an item, a list and
            ' a simple list, and the first two also have a CodeGen cache.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_SimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList)
            ' TaxCapitalGainPropertyImprovement is a different cache from TaxPropertyImprovement
            ' further down. Both are cleared, and neither Clear empties the other.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList)
            ' The rental period caches end the capital gain families.
            ' TaxReturn_CapitalGainPropertyRentalPeriod is cleared much later, so a throw in
            ' between leaves it filled while these are empty.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItemList)
            ' Charity contributions have item, CodeGen, list and simple list caches.
            ' TaxReturn_USCharityContribution is a separate cache, cleared in the TaxReturn block.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList)
            ' TaxCompany has no CodeGen cache here, only the item, the list and the simple list.
            ' TaxReturn_NonUSCompany is cleared later as a separate cache.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCompany.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCompany_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCompany_SimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_SimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList)
            ' TaxDependentProvider has a second code cache, TSJTypeCodeGen, beside its plain
            ' CodeGen. TSJType_Usage near the end of the routine is cleared apart from both, so a
            ' throw between them leaves the usage cache filled while these are empty.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_TSJTypeCodeGen.CacheItemList)
            ' TaxDividend is the first type in this block with US and NonUS splits: a list and a
            ' simple list for each, plus the item and CodeGen caches, six in all.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList)
            ' TaxEmployer and TaxEmployment are separate families with similar names. Each has
            ' item, CodeGen, list and simple list caches, and clearing one family does nothing to
            ' the other.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList)
            ' Stock options have the US and NonUS split but no CodeGen cache: the item and four
            ' lists, five caches in all.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList)
            ' TaxExpense is split three ways, FEIE, NonUS and US, each with a list and an expense
            ' simple list, which gives seven caches with the item. TaxReturn_FEIEExpense is a
            ' separate cache, cleared in the TaxReturn block.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USList.CacheItemList)
            ' If this Clear throws, IsRefreshMenuCount is already True and the caches from
            ' TaxAdvanceChildTaxCredit through TaxExpense_USList are empty. The TaxFBAR caches
            ' after this line keep their entries, as do TaxReturn_FBAR, TaxReturn_FBARAsset and
            ' the final user group.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList)
            ' Gifts are split into FromCorp, FromPerson and ToPerson, each with a list and a
            ' simple list. With the item, CodeGen and TSJTypeCodeGen caches, that makes nine gift
            ' caches.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList)
            ' TaxHomeHistory and TaxHousehold each have item, CodeGen, list and simple list
            ' caches. TaxReturn_HomeHistory and TaxReturn_Household are separate caches, cleared
            ' in the TaxReturn block.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_SimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList)
            ' TaxInterest has the same six-cache shape as TaxDividend: the item, CodeGen, and a
            ' list and simple list for each of NonUS and US.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList)
            ' These contribution caches are separate from TaxReturn_IRAAccount in the TaxReturn
            ' block. Clearing them does not empty that cache.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList)
            ' TaxPayment has five CodeGen caches besides its list caches. Each is a separate
            ' CacheItemList and is cleared on its own line, since clearing one does not clear the
            ' others.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment.CacheItemList)
            ' Besides NonUS, TaxPayment has IRS and USState splits, each with a list and a simple
            ' list. The CodeGen caches are spread among them by name order, not grouped together.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList)
            ' TaxPFIC and TaxPFICSale are two families, each with an item, a list and a simple
            ' list and no CodeGen. TaxReturn_PFIC and TaxReturn_PFICSale come later as separate
            ' caches.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList)
            ' TaxProperty_GridList, and TaxPropertyExpense_FullList a few lines down, are caches
            ' separate from the plain List and SimpleList. Clearing TaxProperty or
            ' TaxPropertyExpense alone would leave them filled.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList)
            ' TaxProperty_CodeGen is one of the four TaxProperty caches cleared here, together
            ' with the item, GridList and SimpleList.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList)
            ' TaxPropertyExpense_List is the fourth property expense cache, after the item,
            ' CodeGen and FullList. TaxReturn_PropertyExpense is separate and is cleared later.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList)
            ' TaxPropertyImprovement has the item, CodeGen, list and simple list caches. After its
            ' simple list returns, the TaxReturn block begins.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList)
            ' The TaxReturn caches run from here to TaxReturn_WinScreenList. They hold the
            ' per-return sections as well as the question-set and screen caches.
            ' TaxReturn_QuestionScreenCount and TaxReturn_ValidQuestionSet are cleared in the same
            ' pass, so a cached count or validity answer cannot outlast the sections it sits
            ' beside.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList)
            ' TaxReturn_AdvanceChildTaxCredit pairs with the TaxAdvanceChildTaxCredit caches at
            ' the top of the Tax block. Clearing only those would leave this section cache
            ' answering with what it held before the call.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList)
            ' TaxReturn_Client is separate from the Client caches cleared near the top. A throw
            ' anywhere between them leaves Client empty and this cache filled, so a client read
            ' through a return can differ from a direct client read.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Client.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CopyFromList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList)
            ' The data submission report and its Required variant are two caches. Both are
            ' cleared, so the Required entry is not served from before the call beside a rebuilt
            ' report.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList)
            ' TaxReturn_FATCAAsset, TaxReturn_FBAR and TaxReturn_FBARAsset are three separate
            ' caches, and the TaxFBAR family in the Tax block is another set again. All of them
            ' are cleared in this one pass.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Health.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Household.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList)
            ' TaxReturn_IRSConsent1 and TaxReturn_IRSConsent2 are separate caches and both are
            ' cleared. TaxReturn_TermsConsent further down is a third consent cache, cleared in
            ' the same pass.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList)
            ' These Is caches sit beside the section caches and are cleared whole like them, so no
            ' cached answer from before the call survives for any return.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList)
            ' TaxReturn_List is cleared partway through the block, after many section caches. A
            ' reader between the TaxReturn Clear and this one can get a fresh return while the
            ' list still answers from old entries.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList)
            ' The NonUS sections run from here to TaxReturn_NonUSUnemploymentBenefit. The US
            ' sections run later, from TaxReturn_USCapitalGainNonProperty to
            ' TaxReturn_USUnemploymentBenefit. Name order keeps each side together, so a throw
            ' inside the US run leaves every NonUS section already empty.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList)
            ' TaxReturn_ProformaPendingList is cleared whole, so the pending entries of every
            ' return are dropped with it.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ProformaPendingList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList)
            ' TaxReturn_QuestionSet is cleared well before TaxReturn_ValidQuestionSet. Between the
            ' two, a reader can see a rebuilt question set beside a validity answer cached before
            ' the call.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList)
            ' TaxReturn_ResidentialAddress and TaxReturn_CorrespondenceAddress are two caches, and
            ' the Address cache at the very top of the routine is a third. All three are cleared,
            ' with most of the routine lying between the first and the other two.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList)
            ' TaxReturn_Search is emptied whole like Client_Search and DBUser_Search. No search
            ' terms reach this routine, so every cached result goes.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheItemList)
            ' TaxReturn_StateFiling and its Identity cache are separate from the TaxStateFiling
            ' family, which is cleared after the TaxReturn block.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SubTitleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList)
            ' No key is passed to either the web list or the screen list below, so each is emptied
            ' whole.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList)
            ' TaxReturn_WinScreenList is the last TaxReturn_ cache. Once it returns, every
            ' TaxReturn_ cache named in this routine is empty, and TaxReturnFile follows.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList)
            ' TaxReturnFile falls outside the TaxReturn_ block above but is cleared in the same
            ' pass. Skipping it would leave file entries from before the transfer beside freshly
            ' read return data.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturnFile.CacheItemList)
            ' Self-employment has three families, the business, its expenses and its vehicles,
            ' each split into US and NonUS lists with simple forms. The expense family has an
            ' OtherCodeGen cache in place of a plain CodeGen.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList)
            ' TaxStateFiling has only the item, list and simple list caches, with no CodeGen.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList)
            ' TaxTrip has the item, CodeGen and list caches. TaxReturn_USTravel is a separate
            ' cache, cleared in the TaxReturn block.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxTrip.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxTrip_CodeGen.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxTrip_List.CacheItemList)
            ' TaxUnemploymentBenefit has the item, list and simple list.
            ' TaxReturn_NonUSUnemploymentBenefit and TaxReturn_USUnemploymentBenefit are separate
            ' caches, cleared earlier in the TaxReturn block.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList)
            ' This simple list ends the Tax caches. If the routine reaches the next line, every
            ' cache from TaxAdvanceChildTaxCredit through this one has been emptied and the
            ' refresh flag is set.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList)
            ' These caches belong to other areas but are cleared in the same pass. Removing one
            ' from this list lets it keep entries from before the transfer.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList)
            ' TopData_TaxReturn sits outside the TaxReturn_ block, so emptying those caches does
            ' not empty it, and it needs this line of its own.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList)
            ' TSJType_Usage is cleared long after the TSJTypeCodeGen caches of
            ' TaxDependentProvider and TaxGift. A throw in between leaves this usage cache filled
            ' while those code caches are empty.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList)
            ' WorkflowAction_SimpleList is the last cache in name order. After it comes only the
            ' user and access group, which stands outside that order.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheItemList)
            ' The user, permission and SQL access caches are cleared last. Every Clear above must
            ' return before any of these runs. If an earlier call throws, DBUser,
            ' DBUser_DALSecurity, Permissions and the rest of this group keep their old entries,
            ' and a permission read straight after that failed call can still be served from
            ' cache.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList)
            ' DBUser itself is cleared here, not with DBUser_Internal and the other early user
            ' caches. The single-user cache is therefore among the last entries dropped.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.CacheItemList)
            ' The three pending-email caches are cleared together after the refresh flag.
            ' DBUser_WebEmailVerify, from the early group, is cleared before the flag.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList)
            ' DBUser_List is emptied here, long after DBUser_SimpleList and DBUser_Search. A user
            ' list and a simple user list read during the call can come from different moments.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Options.CacheItemList)
            ' DBUser_SQLServerList is cleared with the access caches at the end, right before
            ' Permissions, SQLAccess and the SQLUser caches.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList)
            ' Permissions and SQLAccess are cleared as whole lists like the rest. There is no
            ' per-user key here, so every user's cached entries are dropped, not only those the
            ' transfer touched.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList)
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLAccess.CacheItemList)
            ' The SQLUser caches are the last ones cleared. Reaching them means every Clear above
            ' returned, and the refresh flag is set by then.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList)
            ' SQLUser_Missing is the last line. When it returns, the routine has emptied every
            ' cache it names and IsRefreshMenuCount stays True, because nothing here sets it back
            ' to False.
            TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLUser_Missing.CacheItemList)

        End Sub

    End Class

End Namespace
