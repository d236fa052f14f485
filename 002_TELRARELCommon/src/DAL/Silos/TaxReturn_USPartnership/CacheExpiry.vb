' Discards cached entries across a broad set of data-layer types by calling Clear on the
' CacheItemList of each type reached through TELRAREL.Common.Helpers.RENNONOR.DataLayer. Partway
' through, it also sets the RENNONOR.IsRefreshMenuCount flag. The class keeps no state of its own:
' every effect lands on members reached through type names rather than instances, so any code in
' the process sees the emptied lists as soon as the call returns. The calls run one after another
' with no lock and no error handling. Callers need no setup, and nothing in the method depends on
' earlier calls.
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxReturn_USPartnership

  ''' <summary>
  ''' Has no fields and no instance members; its one member is Shared, so callers use
  ''' CacheExpiry.ExpireSaveRelatedCache() without creating an object.
  ''' </summary>
  Public Class CacheExpiry

    ''' <summary>
    ''' Takes no arguments and returns nothing; its whole result is the side effect on the lists
    ''' below. Every cache is named by hand, so a type whose cache should be dropped by this call
    ''' needs its own line here, and a type left out keeps its entries. Line order matters only when
    ''' a Clear throws: the exception goes to the caller, lists above that line are already empty,
    ''' and lists below keep their entries. For example, if the Client_List clear failed, Address
    ''' through Client_CCHExport would be emptied, while Client_List and everything after it would
    ''' not.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

      ' Address and CalendarYear are cleared with the rest. No line in this method reads from any
      ' list, so moving a line changes the outcome only in the exception case described above.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Address.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.CalendarYear.CacheItemList.Clear()

      ' Each export log type and its _EmailNotificationList counterpart has its own CacheItemList.
      ' Both are named, because this method does not rely on clearing one to empty the other.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear()
      ' ChangeLog has three caches (the item, a list and a report list). All three are cleared in
      ' one run, so none of them is left holding pre-call entries while the others are empty.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog_ReportList.CacheItemList.Clear()

      ' The Client block covers the single-item cache plus every list, search, export and reminder
      ' variant under the Client prefix. A new Client_ variant that caches data needs its own line
      ' in this block to be expired by this method.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear()

      ' DBUser_WebEmailVerify is the only DBUser-prefixed list this method clears. Any other cache
      ' under that prefix keeps its entries after the call.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear()

      ' The EngagementLetter group includes the IsTermsEmailRequired cache alongside the item and
      ' list caches, so its entries are dropped at the same moment as the letters' own caches.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear()

      ' LegacyProject and Project are separate types with separate caches, and this method names
      ' each group explicitly instead of clearing one through the other.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear()

      ' Project carries many variants: the single item, child and related lists, current and
      ' simple lists, the fileholder list, and several performance and pipeline lists. Each
      ' variant is a distinct cache and is cleared on its own line.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_ChildList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear()
      ' The KPI performance caches come in list, summary-list, by-complexity and by-team-member
      ' forms. Each form is a separate CacheItemList, so all of them are cleared rather than only
      ' the base lists.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_FileholderList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_List.CacheItemList.Clear()
      ' The pipeline performance caches come in a plain form and a by-team-role form; both are
      ' emptied here alongside the other Project lists.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_RelatedList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_SimpleList.CacheItemList.Clear()

      ' ProjectEfficiency keeps caches grouped by client, by project and by team member, plus a
      ' team-member performance list. After this block, none of those groupings can still serve
      ' entries cached before the call.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList.Clear()

      ' The ProjectQuality block is the only place in the method where a step other than a Clear
      ' call appears.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()
      ' ProjectQuality_Count is cleared first, and the menu flag is set right after. By the time
      ' IsRefreshMenuCount is True, the count cache is already empty.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()
      ' The flag is set on every call, whether or not ProjectQuality_Count held entries. This
      ' method never sets it back to False, so repeated calls leave it True.
      TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
      ' The remaining ProjectQuality lists are emptied after the flag goes up. Within this block,
      ' that is the one ordering difference from the other lines.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()

      ' Here the tax entity types begin. Most have a base cache plus _List and _SimpleList
      ' variants, and some add a _CodeGen cache. Every variant present is named, so none keeps
      ' entries the others have dropped.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_SimpleList.CacheItemList.Clear()
      ' TaxAlimony splits its lists into paid and received, and each direction has both a full
      ' list and a simple list cache. All of these are cleared here along with the base and
      ' _CodeGen caches.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList.Clear()
      ' The capital gain block runs from TaxCapitalGain through the property, improvement and
      ' rental-period types. The child types have their own caches, so they are listed one by one
      ' rather than relying on the parent.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItemList.Clear()

      ' TaxCharityContribution follows the four-line pattern (base, _CodeGen, _List, _SimpleList).
      ' TaxCompany just below has no _CodeGen line.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCompany.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCompany_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCompany_SimpleList.CacheItemList.Clear()
      ' TaxDependent, TaxDependentExpense and TaxDependentProvider are distinct types. Each gets
      ' the same four lines: base, _CodeGen, _List and _SimpleList.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependent_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear()
      ' The dividend, interest, stock option and payment types split their caches into US and
      ' non-US. Both sides are cleared on every call, since the method takes no argument that
      ' could pick one.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear()
      ' TaxEmployer and TaxEmployment are separate types with parallel cache sets, each cleared in
      ' full.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList.Clear()
      ' TaxExpense has FEIE, non-US and US list caches, plus a simple list per side. Those simple
      ' lists are named with ExpenseSimpleList rather than the _SimpleList form used elsewhere, so
      ' a search for _SimpleList alone would miss them.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USList.CacheItemList.Clear()
      ' TaxFBAR uses the four-line pattern. It is a separate type from TaxReturn_FBAR and
      ' TaxReturn_FBARAsset further down, which are cleared on their own lines.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear()
      ' TaxGift has lists for from-corp, from-person and to-person, each with a simple list. It
      ' also has TaxGift_TSJTypeCodeGen, whose name breaks the usual _CodeGen form but which
      ' belongs to the same gift block.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList.Clear()
      ' TaxHomeHistory and TaxHousehold each follow the base, _CodeGen, _List and _SimpleList
      ' pattern.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear()
      ' TaxPayment uses several CodeGen caches with descriptive prefixes (USEstimate, USExtension,
      ' USStatePriorYearBalance, USStateRefund) instead of one _CodeGen. Each is a separate list
      ' and each is cleared.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear()
      ' TaxPFIC and TaxPFICSale have list and simple-list caches but no _CodeGen line here.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList.Clear()
      ' TaxProperty uses _GridList instead of _List, and TaxPropertyExpense has _FullList and
      ' _List but no _SimpleList. The lines follow each type's own variants rather than a fixed
      ' pattern, so check a type's variants before adding or removing lines.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList.Clear()
      ' The TaxReturn block holds one cache per TaxReturn_ suffix, in alphabetical order by
      ' suffix. The order has no effect on the outcome, but it makes a missing or duplicated
      ' suffix easy to spot when editing.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear()
      ' Besides per-section caches, this block clears return-level lists and lookups such as
      ' TaxReturn_Client, _CopyFromList, _List, _Search, _Simple, _WebList and _WinScreenList.
      ' After the call, a return listing cannot come from entries cached earlier.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Client.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CopyFromList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear()
      ' TaxReturn_FEIE and TaxReturn_FEIEExpense are different lists from the TaxExpense_FEIE
      ' caches cleared earlier. This method empties both sets.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Health.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Household.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear()
      ' IRSConsent1 and IRSConsent2 are two separate caches. Both must be listed, because neither
      ' line covers the other.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList.Clear()
      ' The NonUS section caches run here, and the matching US ones follow further down. Some have
      ' no line on the other side, such as NonUSPrivatePension and NonUSFund.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ProformaPendingList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear()
      ' QuestionScreen, QuestionScreenCount and QuestionSet are cleared here, and ValidQuestionSet
      ' further down, all in the same call. None of these question caches outlives the call while
      ' its siblings are emptied.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SubTitleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
      ' The US section caches mirror the NonUS run above. They also add US-only sections such as
      ' GovtPayment, StudentLoan, Travel and Retirement.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
      ' TaxReturnFile has no underscore. It is a separate type from the TaxReturn_ caches above
      ' and is listed after them.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturnFile.CacheItemList.Clear()
      ' Self-employment, its expenses and its vehicles each split into US and non-US lists and
      ' simple lists. TaxSelfEmploymentExpense has _OtherCodeGen in place of a plain _CodeGen,
      ' while the other two use _CodeGen.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear()

      ' TaxStateFiling is a different type from TaxReturn_StateFiling and
      ' TaxReturn_StateFilingIdentity above, and both sets are cleared.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear()

      ' TaxTrip has _CodeGen and _List caches, with no _SimpleList line.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxTrip.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxTrip_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxTrip_List.CacheItemList.Clear()

      ' TaxUnemploymentBenefit is separate from TaxReturn_USUnemploymentBenefit and
      ' TaxReturn_NonUSUnemploymentBenefit above; this method clears the type's own three caches
      ' here.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear()
      ' TaxYear_AddTaxReturnList is the only TaxYear-prefixed cache cleared. CalendarYear near the
      ' top is a different type.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList.Clear()

      ' Timesheet has an item cache and a list cache, and both are cleared.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()

      ' TopData_TaxReturn and TSJType_Usage sit outside the Tax* prefix groups but are still
      ' cleared on every call. After the last line the method returns with no result, so the only
      ' sign of success to the caller is that no exception was raised.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()

    End Sub

  End Class

End Namespace
