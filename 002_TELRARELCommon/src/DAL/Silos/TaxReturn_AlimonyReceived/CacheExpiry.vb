Namespace DAL.Silos.TaxReturn_AlimonyReceived
''' <summary>
''' Has no fields or instance members; the single Shared method is the whole class, so nothing needs
''' to be created or disposed to use it.
''' </summary>
Public Class CacheExpiry

  ''' <summary>
  ''' Clears 319 cache lists in a fixed sequence and sets the menu-count refresh flag once along the
  ''' way. There is no Try/Catch, so an exception from any Clear call stops the method at that point
  ''' and every list after it stays as it was. The method takes no arguments, so no tax-return,
  ''' client or user key reaches Clear. Each list is handed over whole, and whatever Clear does
  ''' applies to all of it, not only to entries for the return that was saved. Call this after the
  ''' save has succeeded. A list that is read and refilled between a clear and the save could hold
  ''' the pre-save data again.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()


    'Common Child Items (Of Parents that are likely to be Cached by the app)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Address.CacheItemList)
    ' Entries follow case-insensitive name order rather than how the data relates. TaxInterest
    ' comes before TaxIRAContribution, TaxPFIC after TaxPayment, and DBUser_WebEmailVerify sits
    ' between the Client and EngagementLetter entries. Because of that order, a missing variant
    ' shows up as a gap among its alphabetical neighbours. A list inserted by that order also
    ' lands on the same side of the menu flag as those neighbours.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CalendarYear.CacheItemList)
    ' The CCH export logs and their email-notification lists are separate caches. The
    ' _EmailNotificationList variants get their own lines and are not reached through the parent
    ' log's list.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList)
    ' There are two export-log families, one at client level and one at tax-return level, and each
    ' has its own notification list. This method clears both families on every call, not only the
    ' one keyed to tax returns.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList)
    ' The change-log record, its list and its report list are three distinct caches, and all three
    ' are cleared on every alimony-received save.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog_ReportList.CacheItemList)
    ' Client and each of its views, such as search, team-member, reminder and ready-to-send lists,
    ' are cleared one by one. A client view missing from this block keeps whatever this method
    ' would otherwise have dropped.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList)
    ' Client_CCHExport and Client_ReadyToSendToCCH are client-side entries.
    ' TaxReturn_ReadyToSendToCCH, cleared much later in name order, is a separate list, so one
    ' call of this method resets the ready-to-send entries at both the client level and the return
    ' level.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_CCHExport.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList)
    ' Client_Search, Client_List and Client_TaxReturnReminderList each get their own call. A
    ' cached search result is therefore dropped on this line. It is not dropped as a side effect
    ' of clearing Client or Client_List.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList)
    ' DBUser_WebEmailVerify is placed here only because of where its name sorts; it is not part of
    ' the Client group. Like every entry, it is cleared unconditionally, since nothing in the
    ' method looks at what the save changed.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList)
    ' Engagement letter entries include a flag-style list, EngagementLetter_IsTermsEmailRequired,
    ' which is cached like any other list and so must be cleared by name as well.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList)
    ' The engagement-letter _List and _SimpleList are two caches of one entity. Each has its own
    ' call, and neither is reached through the other or through the EngagementLetter record list.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList)
    ' LegacyProject has only a record list and a _List here, with no _SimpleList. It is a separate
    ' group from Project below, and neither group's calls reach the other group's lists.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList)
    ' The Project block includes derived KPI and pipeline performance summaries. These are cached
    ' separately from the Project record, so each summary needs its own clear rather than
    ' following from the record's.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project.CacheItemList)
    ' Project_AtRiskList, Project_ChildList and Project_RelatedList each have their own line. None
    ' of them is covered by the Project record list at the head of this block.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_ChildList.CacheItemList)
    ' Project_CurrentSimpleList and Project_SimpleList are two different simple lists, and both
    ' are named. Adding another filtered simple list would need a third line.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList)
    ' The DIH family has three entries: by project complexity, the plain list and the summary. The
    ' DIR family below has four: by team member, the by-team-member summary, the plain list and
    ' the summary. Counting them is a quick coverage check: 3 + 4 = 7 KPI lists in this block.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList)
    ' The DIR by-team-member lists come as a detail list and a summary list, and both are named. A
    ' further summary variant would need a line of its own, because neither existing call reaches
    ' it.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList)
    ' Project_FileholderList and Project_List sit between the KPI and pipeline lists purely by
    ' name order. Project_List is cleared in addition to the Project record list at the top of the
    ' block.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_FileholderList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_List.CacheItemList)
    ' The two pipeline-performance lists, by team role and overall, have the same shape as the KPI
    ' lists: a breakdown plus a plain list, each cleared on its own line.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_RelatedList.CacheItemList)
    ' Project_SimpleList closes the Project block, which names 17 lists counting the record.
    ' ProjectEfficiency, next, is a separate set of caches despite the shared prefix.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_SimpleList.CacheItemList)
    ' ProjectEfficiency has per-client, per-project and per-team-member lists as well as the base
    ' list. All of them are cleared, since none is derived from another inside this method.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency.CacheItemList)
    ' ProjectEfficiency_ByClientList is a different list from Client_ProjectEfficienyList in the
    ' client block. Each is cleared on its own line, so removing either line leaves that list out
    ' of this method.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList)
    ' ProjectEfficiency_TeamMemberPerformanceList is separate from
    ' ProjectEfficiency_ByTeamMemberList, and the two are cleared independently. It is the last of
    ' six efficiency entries.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)
    ' ProjectQuality runs across the menu flag. Its record and breakdown lists up to
    ' ProjectQuality_Count are cleared before the flag is set, and its list, report list and to-do
    ' list after it.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList)
    ' The three ProjectQuality breakdowns split results by assessor, by team member and by
    ' team-member role. All three run before the flag, so an exception in any of them leaves
    ' IsRefreshMenuCount as it was.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
    ' ProjectQuality_Count is the 52nd and last clear before the menu flag. Adding a list whose
    ' name sorts before ProjectQuality_List, in name order, would make it 53 clears before the
    ' flag and move the flag one call later.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList)
    ' The menu flag is set in the middle of the clears rather than at either end. 52 clears run
    ' before it and 267 after. With no exception handling, a failure in the first 52 leaves the
    ' flag unset. A failure after it leaves the flag set while later lists are still filled, so
    ' moving this line changes which failures skip it. Nothing in this method ever sets it back to
    ' False; that is left to whatever reads it.
    TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
    ' ProjectQuality_List is the first clear after IsRefreshMenuCount is set. From here on, an
    ' exception leaves the flag True while this list and everything after it are not cleared by
    ' this call.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList)
    ' ProjectQuality_ToDoList ends the non-tax entries at the top. The Tax-prefixed groups that
    ' follow run in name order up to TaxYear_AddTaxReturnList, after which a last few non-tax
    ' lists appear.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList)
    ' From here the per-entity tax lists mostly repeat one pattern: the base record, often a
    ' _CodeGen list, then _List and _SimpleList, or a US and NonUS split of them. Each variant is
    ' passed as its own CacheItemList. When an entity's lists are added to this method, every
    ' variant has to get its own line; a variant left out is never touched by this method.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.CacheItemList)
    ' TaxAdvanceChildTaxCredit has no _CodeGen entry, only the record, _List and _SimpleList.
    ' TaxReturn_AdvanceChildTaxCredit is a different list, cleared later in the TaxReturn_ block.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_SimpleList.CacheItemList)
    ' Both the paid and the received alimony lists are cleared, together with the shared
    ' TaxAlimony record and its _CodeGen list, not only the received side.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony.CacheItemList)
    ' TaxAlimony_CodeGen is the only alimony code list in this method. No paid-specific or
    ' received-specific _CodeGen appears, so both directions rely on this one clear.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList)
    ' TaxAlimony_ReceivedList and TaxAlimony_ReceivedSimpleList are entity-level lists, distinct
    ' from TaxReturn_AlimonyReceived, which holds this silo's own CacheItem type. All three are
    ' cleared, but at different points in the method.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList)
    ' TaxCapitalGain has the full four-entry pattern: record, _CodeGen, _List and _SimpleList. The
    ' property-based capital-gain entities after it are separate caches, and clearing
    ' TaxCapitalGain does not stand in for them.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_SimpleList.CacheItemList)
    ' TaxCapitalGainProperty repeats the four-entry pattern. Its improvement and rental-period
    ' children below have three entries each and no _CodeGen.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList)
    ' TaxCapitalGainPropertyImprovement is separate from TaxPropertyImprovement further down, and
    ' TaxReturn_CapitalGainPropertyImprovement is a third list. Each of the three has its own
    ' line.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList)
    ' Rental periods complete the capital-gain family: 4 for TaxCapitalGain, 4 for
    ' TaxCapitalGainProperty, and 3 + 3 for its two children, giving 14 consecutive clears.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItemList)
    ' TaxCharityContribution follows the four-entry pattern without a US/NonUS split. The only
    ' per-return view of it in this method is TaxReturn_USCharityContribution.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList)
    ' TaxCompany has no _CodeGen entry. Its per-return list appears later as
    ' TaxReturn_NonUSCompany, and no TaxReturn_USCompany is cleared here.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCompany.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCompany_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCompany_SimpleList.CacheItemList)
    ' The dependent entities come as three groups of four: TaxDependent, TaxDependentExpense and
    ' TaxDependentProvider, each with record, _CodeGen, _List and _SimpleList, for 12 consecutive
    ' clears.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_SimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList)
    ' TaxDependentProvider has no TaxReturn_ list in this method. TaxDependent and
    ' TaxDependentExpense do: TaxReturn_Dependent and TaxReturn_DependentExpense.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList)
    ' TaxDividend is the first entity with both a _CodeGen list and a US/NonUS split, making six
    ' entries: the record, _CodeGen and four regional lists. NonUS sorts before US, so the NonUS
    ' pair comes first.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList)
    ' Dividend, interest, stock option, self-employment and expense lists are split into US and
    ' NonUS caches. Both halves are cleared because each is passed separately.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList)
    ' TaxEmployer and TaxEmployment are two different entities with near-identical names, each
    ' with its own four-entry pattern. When checking coverage, read them as two groups, not one.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList)
    ' TaxEmploymentStockOption has the regional split but no _CodeGen entry. It contributes five
    ' clears: the record plus the NonUS and US list and simple list.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList)
    ' TaxExpense has no _CodeGen entry and splits three ways: FEIE, NonUS and US. Its simple lists
    ' are named _...ExpenseSimpleList rather than _...SimpleList, for seven clears in all.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense.CacheItemList)
    ' Within TaxExpense, each ExpenseSimpleList comes before its matching _List, the reverse of
    ' other entities, because "FEIEExpense" sorts before "FEIEList".
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USList.CacheItemList)
    ' TaxFBAR uses the standard four entries. TaxReturn_FBAR and TaxReturn_FBARAsset are cleared
    ' separately in the TaxReturn_ block.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift.CacheItemList)
    ' TaxGift has a plain TaxGift_CodeGen entry here and, further down, TaxGift_TSJTypeCodeGen.
    ' Both are cleared, each by its own call.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_CodeGen.CacheItemList)
    ' Gift lists are split by direction and counterpart (from corporation, from person, to
    ' person), each with its own simple list. TaxGift_TSJTypeCodeGen replaces the plain _CodeGen
    ' name used by other entities.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpSimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonSimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonSimpleList.CacheItemList)
    ' TaxGift_TSJTypeCodeGen sorts last in the gift group, which has nine entries. The TSJType
    ' part of its name also appears in TSJType_Usage, the final call of the method.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList)
    ' TaxHomeHistory and TaxHousehold each follow the four-entry pattern with no regional split.
    ' TaxReturn_HomeHistory and TaxReturn_Household are separate lists, cleared later.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_SimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList)
    ' TaxInterest has the same shape as TaxDividend: record, _CodeGen, then the NonUS pair and the
    ' US pair, six clears in all.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList)
    ' TaxIRAContribution comes after TaxInterest only because the order ignores letter case. With
    ' a case-sensitive order, the capital R would have put it first.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList)
    ' TaxPayment accounts for 11 clears: the record, the IRS, NonUS and US-state list pairs, and
    ' four payment-kind code lists.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment.CacheItemList)
    ' No TaxPayment_USList or TaxPayment_USSimpleList appears in this method. The US side is
    ' covered here by the IRS and USState entries.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList)
    ' TaxPayment has no plain _CodeGen list cleared here. Its code lists are split by payment kind
    ' (estimate, extension, state prior-year balance, state refund), and each kind has its own
    ' line.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList)
    ' TaxPayment_USStateList falls between the code lists purely through name order: "USStateList"
    ' sorts after "USExtension" and before "USStatePriorYear".
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList)
    ' TaxPFIC and TaxPFICSale have no _CodeGen entries, three clears each. TaxReturn_PFIC and
    ' TaxReturn_PFICSale are cleared separately in the TaxReturn_ block.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList)
    ' TaxProperty starts the property group. Together with TaxPropertyExpense and
    ' TaxPropertyImprovement it gives 4 + 4 + 4 = 12 clears, though the first two use different
    ' member names from the usual pattern.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList)
    ' TaxProperty is cleared through a _GridList instead of a _List. TaxPropertyExpense has a
    ' _FullList and a _List but no _SimpleList, so the usual pattern does not hold for these two.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList)
    ' TaxPropertyImprovement is a separate entity from TaxCapitalGainPropertyImprovement. The
    ' TaxReturn_ block clears both TaxReturn_PropertyImprovement and
    ' TaxReturn_CapitalGainPropertyImprovement.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList)
    ' The TaxReturn_ lists are per-return views, one for each question area, plus list, search,
    ' web, report and count views. The return's own alimony-received list sits among them in name
    ' order.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList)
    ' TaxReturn_AdvanceChildTaxCredit is the first of the per-return lists. They are not reached
    ' through the TaxReturn record list, so each one needs its own call.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList)
    ' TaxReturn_AlimonyPaid is cleared directly before the received list. Both alimony lists of a
    ' return are therefore emptied on a save of the received side.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList)
    ' This is the only call that names its type argument. Clear is generic, and here the element
    ' type is given as this silo's own CacheItem instead of being inferred from the argument as
    ' every other line does. This list belongs to the record type whose save triggers the method,
    ' so it is the one most directly affected. If the CacheItem type or the list's element type is
    ' renamed or moved, this line has to change with it.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_AlimonyReceived.CacheItem)(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList)
    ' TaxReturn_BankAccount is the first list after this silo's own. If the explicitly typed call
    ' above throws, this list is not cleared by this call, and neither is any later TaxReturn_,
    ' TaxSelfEmployment, TaxStateFiling, TaxTrip, TaxUnemploymentBenefit, TaxYear, Timesheet,
    ' TopData or TSJType list. The menu flag has already been set to True by then.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Client.CacheItemList)
    ' TaxReturn_CopyFromList, TaxReturn_List, TaxReturn_Search and TaxReturn_WebList are different
    ' listing lists of returns. Each is passed separately, so each has its own call.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CopyFromList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList)
    ' TaxReturn_DataSubmissionReportRequired is a list of its own, cleared apart from
    ' TaxReturn_DataSubmissionReport just above it.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList)
    ' TaxReturn_FATCAAsset, TaxReturn_FBAR and TaxReturn_FBARAsset are three lists. FATCA has no
    ' Tax-prefixed entity group in this method, unlike FBAR.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList)
    ' Report-style lists such as TaxReturn_FrontloadChecklistReport are cleared exactly like data
    ' lists. Nothing in this method treats reports differently.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Health.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Household.CacheItemList)
    ' The HSA contribution and distribution lists have no Tax-prefixed entity group cleared here.
    ' These two per-return lists are the only HSA entries in the method.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList)
    ' TaxReturn_IRSConsent1 and TaxReturn_IRSConsent2 are numbered separately and each needs its
    ' own line. Another numbered consent list would be reached by neither call.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList)
    ' TaxReturn_ISA sorts before TaxReturn_IsConfirmNotification because the order ignores case.
    ' The Is- entries that follow, like EngagementLetter_IsTermsEmailRequired, are passed as lists
    ' and cleared the same way as data lists.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList)
    ' TaxReturn_List sits between LifeInsurance and MaritalStatus purely by name. Clearing it is
    ' separate from clearing the per-area lists around it.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList)
    ' The NonUS per-return lists run unbroken from TaxReturn_NonUSCapitalGainNonProperty to
    ' TaxReturn_NonUSUnemploymentBenefit, 17 lists. The later US run also has 17, but the areas
    ' differ: there is a NonUSEmployerPension and no US list by that name.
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
    ' The NonUS self-employment lists come as three: self-employment, expense and vehicle. These
    ' match the three TaxSelfEmployment entity groups cleared after the TaxReturn_ block.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ProformaPendingList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList)
    ' Counts such as TaxReturn_QuestionScreenCount are cached as lists and cleared like any other
    ' entry. The menu counts are handled only through the flag set earlier.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList)
    ' TaxReturn_QuestionSet and TaxReturn_ValidQuestionSet are separate lists that sit far apart
    ' in name order. Searching for QuestionSet is the way to confirm both are present.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList)
    ' TaxReturn_Search and TaxReturn_Simple are separate lists from TaxReturn_List. Each of the
    ' three listing forms is cleared on its own.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SubTitleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList)
    ' The US per-return run, from TaxReturn_USCapitalGainNonProperty to
    ' TaxReturn_USUnemploymentBenefit, is 17 lists. It includes areas with no NonUS run entry,
    ' such as GovtPayment, Retirement, StudentLoan and Travel.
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
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList)
    ' TaxReturn_WinScreenList ends the run of TaxReturn_ lists, which began with the TaxReturn
    ' record list itself.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList)
    ' TaxReturnFile is a separate list from the TaxReturn_ views above it and is cleared in its
    ' own right.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturnFile.CacheItemList)
    ' TaxSelfEmployment, TaxSelfEmploymentExpense and TaxSelfEmploymentVehicle all split US and
    ' NonUS and make six clears each. Only TaxSelfEmployment and TaxSelfEmploymentVehicle have a
    ' plain _CodeGen.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList)
    ' TaxSelfEmploymentExpense uses an _OtherCodeGen list instead of a plain _CodeGen one, so a
    ' search for _CodeGen names alone would miss it.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList)
    ' TaxSelfEmploymentVehicle follows the TaxSelfEmployment shape: record, _CodeGen, then the
    ' NonUS and US pairs.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList)
    ' TaxStateFiling has no _CodeGen. The TaxReturn_StateFiling and TaxReturn_StateFilingIdentity
    ' lists were cleared earlier in the TaxReturn_ block.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList)
    ' TaxTrip has a record, _CodeGen and _List but no _SimpleList, three clears in all.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxTrip.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxTrip_CodeGen.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxTrip_List.CacheItemList)
    ' TaxUnemploymentBenefit has no _CodeGen and is the last Tax-prefixed entity group.
    ' TaxReturn_NonUSUnemploymentBenefit and TaxReturn_USUnemploymentBenefit were cleared
    ' separately.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList)
    ' The last lists fall outside the Tax entity groups: the add-return year list, timesheets, the
    ' top-level return data and TSJType_Usage. They are still cleared on every alimony-received
    ' save.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList)
    ' Timesheet and Timesheet_List are cleared as a record/list pair, the same two-entry shape as
    ' LegacyProject.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList)
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList)
    ' TopData_TaxReturn is distinct from every TaxReturn_ list. Because its name sorts into this
    ' final group, it is easy to miss when checking the per-return lists.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList)
    ' TSJType_Usage is the final call. When it returns, the method ends with the menu flag left
    ' True. As a Sub it returns nothing, so the caller sees success only as the absence of an
    ' exception.
    TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList)

  End Sub

End Class
End Namespace
