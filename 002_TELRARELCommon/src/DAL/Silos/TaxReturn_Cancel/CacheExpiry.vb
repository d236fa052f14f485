' Hands the CacheItemList of each data-layer type named below to DAL.Helpers.Extensions.Clear, one
' call after another, and sets the shared IsRefreshMenuCount flag to True partway through. The
' lists are reached through qualified paths, not through an instance created here, so the sub
' works on state that outlives the call. There is no loop, collection or condition, so the set of
' lists handled is exactly the set of lines written here. To cover a new data-layer type, add
' another Clear line for it. The calls run strictly top to bottom, and an exception from any call
' stops the rest.
Namespace DAL.Silos.TaxReturn_Cancel
''' <summary>
''' The class has no fields and only one Shared sub, so callers never create an instance and nothing
''' here keeps state between calls.
''' </summary>
Public Class CacheExpiry

  ''' <summary>
  ''' Takes no arguments and returns nothing, so its whole effect is through the Clear calls and the
  ''' flag assignment. The body has no Try block, so an exception from one Clear call goes to the
  ''' caller and every line after it is skipped. When the call completes, every listed CacheItemList
  ''' has been passed to Clear exactly once and the flag is True.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()

    ' Lines are grouped by type family, with each base type followed by its underscore variants
    ' and the families in roughly alphabetical order. Keeping that order makes it easy to see
    ' whether a variant is missing when a family is extended.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Address.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.CalendarYear.CacheItemList)
    ' Each CCH export log type is paired with an _EmailNotificationList variant. Both members of
    ' each pair are handed over together, so the log and its notification list are cleared in the
    ' same pass.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList)
    ' The ChangeLog family is handled as three entries: the base type, _List and _ReportList. A
    ' new ChangeLog view with its own CacheItemList would need its own line here.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ChangeLog.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ChangeLog_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ChangeLog_ReportList.CacheItemList)
    ' The Client family has more variants than most: the base type, the CCH export and
    ' ready-to-send views, a list, a search, reminder and team-member lists, and a
    ' project-efficiency list. Each one has its own CacheItemList, so each needs its own line.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Client_CCHExport.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList)
    ' Client_ReadyToSendToCCH has a counterpart, TaxReturn_ReadyToSendToCCH, further down. Both
    ' are handed over in the same run, so neither one is left behind when the other is cleared.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList)
    ' DBUser_WebEmailVerify is the only DBUser-prefixed entry in the sequence. It is handed over
    ' on its own, with no list or simple-list companion.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList)
    ' The EngagementLetter family covers the base type, the _IsTermsEmailRequired check and two
    ' list shapes, _List and _SimpleList.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.EngagementLetter.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.EngagementLetter_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList)
    ' LegacyProject is handled separately from Project, as just the base type and _List, so
    ' changes to one family do not carry over to the other here.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList)
    ' The Project family is the longest non-tax run. Besides the base, child, related, list and
    ' simple-list views, it includes the KPI and pipeline performance lists, each with its own
    ' CacheItemList.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_ChildList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList)
    ' The KPI performance lists come in matching detail and summary forms, such as
    ' Project_DIHKPIPerformanceList and Project_DIHKPIPerformanceSummaryList. Both forms are
    ' handed to Clear. A new breakdown added as a detail and summary pair needs two lines.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList)
    ' Project_FileholderList and Project_List sit between the KPI lists and the pipeline lists
    ' because of the name order, not because of any dependency. Calls in this run do not read each
    ' other's results, so their relative order only affects which lists are already handled if an
    ' earlier call throws.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_FileholderList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_RelatedList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Project_SimpleList.CacheItemList)
    ' ProjectEfficiency is handled as the base type plus views by client, by project, by team
    ' member, the plain list and team-member performance.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)
    ' The ProjectQuality family has the most variants: assessor, team-member and team-member-role
    ' views, a count, a list, a report list and a to-do list.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
    ' ProjectQuality_Count is the last list handed over before the menu-count flag is set. The
    ' count list and the flag change together in this sequence, one right after the other.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList)
    ' Sets the shared flag directly after the count list, not at the end of the sub. If a Clear
    ' call from here on throws, the flag is already True. For example, a failure while handling
    ' ProjectQuality_List leaves the flag set while that list and every later one stay untouched.
    ' A failure on any line above leaves the flag as it was. Setting it to True on repeated runs
    ' has the same effect as setting it once.
    Common.Helpers.RENNONOR.IsRefreshMenuCount = True
    ' The sequence continues after the flag with the remaining ProjectQuality variants, then moves
    ' on to the Tax-prefixed data-layer types.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList)
    ' From here the tax families follow a common pattern: a base type, often a _CodeGen variant,
    ' and one or more _List and _SimpleList pairs. TaxAdvanceChildTaxCredit is handed over as
    ' base, _List and _SimpleList only.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_SimpleList.CacheItemList)
    ' TaxAlimony is split into paid and received sides, each with a full list and a simple list,
    ' plus the base type and _CodeGen, for six entries in total.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxAlimony.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList)
    ' The capital-gain data comes in four related families: TaxCapitalGain,
    ' TaxCapitalGainProperty, TaxCapitalGainPropertyImprovement and
    ' TaxCapitalGainPropertyRentalPeriod. Only the first two include a _CodeGen entry here.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_SimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList)
    ' The improvement and rental-period sub-families of capital-gain property are each handed over
    ' as base, _List and _SimpleList.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItemList)
    ' TaxCharityContribution follows the full four-entry pattern: base, _CodeGen, _List and
    ' _SimpleList.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList)
    ' TaxCompany is handed over as three entries, the base type, _List and _SimpleList.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCompany.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCompany_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxCompany_SimpleList.CacheItemList)
    ' The dependent data is spread over three families, TaxDependent, TaxDependentExpense and
    ' TaxDependentProvider, and each uses the full four-entry pattern.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDependent.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDependent_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDependent_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDependent_SimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList)
    ' The dividend, interest, payment, employment stock option and self-employment families are
    ' split into US and NonUS sides instead of one _List. Each side has its own list and simple
    ' list, so adding a side means adding two lines.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDividend.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDividend_USList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList)
    ' TaxEmployer and TaxEmployment are separate families, and each is handed over with base,
    ' _CodeGen, _List and _SimpleList.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxEmployment.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxEmployment_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList)
    ' TaxEmploymentStockOption uses the US/NonUS split with no _CodeGen entry in this sequence.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList)
    ' TaxExpense has three sides, FEIE, NonUS and US. Each side has a list and an expense simple
    ' list whose name ends in ExpenseSimpleList, not just SimpleList.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxExpense.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxExpense_USList.CacheItemList)
    ' TaxFBAR follows the four-entry pattern: base, _CodeGen, _List and _SimpleList.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxFBAR.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxFBAR_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList)
    ' TaxGift is split three ways (from a corporation, from a person and to a person), each with a
    ' list and a simple list, plus the base type and _CodeGen.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxGift.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxGift_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpSimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonSimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonSimpleList.CacheItemList)
    ' TaxGift_TSJTypeCodeGen is a second code-gen entry in the gift family, with its name ending
    ' in CodeGen rather than _CodeGen. A separate TSJType_Usage entry is handed over at the end of
    ' the sub.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList)
    ' TaxHomeHistory and TaxHousehold each use the full four-entry pattern.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_SimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList)
    ' TaxInterest combines a _CodeGen entry with the US/NonUS split, which gives six entries like
    ' TaxDividend.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxInterest.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxInterest_USList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList)
    ' TaxIRAContribution follows the four-entry pattern.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList)
    ' TaxPayment mixes list views for the IRS, NonUS and US-state sides with several code-gen
    ' variants whose names end in CodeGen after a descriptor, such as USEstimateCodeGen. Every
    ' variant has its own CacheItemList and its own line.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPayment.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList)
    ' TaxPFIC and TaxPFICSale are separate families, each handed over as base, _List and
    ' _SimpleList.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPFIC.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPFIC_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPFICSale.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList)
    ' TaxProperty uses _GridList where most families use _List, next to _CodeGen and _SimpleList.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList)
    ' TaxPropertyExpense is handed over with _FullList and _List and no simple list.
    ' TaxPropertyImprovement, which follows, uses the four-entry pattern.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList)
    ' The TaxReturn base type starts a long run of TaxReturn_ variants, one per section or view of
    ' a return. Each variant has its own CacheItemList, so this run is where most new return
    ' sections will need a line.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_Client.CacheItemList)
    ' Copy-from, correspondence-address and data-submission report views are handled in the same
    ' run as the income and expense sections, so all of them are passed to Clear in the same call
    ' to this sub.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_CopyFromList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList)
    ' The FATCA, FBAR and FEIE return sections each have their own entries here, separate from the
    ' TaxFBAR and TaxExpense families handled above.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_Health.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_Household.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList)
    ' The IRS-related return entries (IPPIN, the two consent types and stimulus payment) are each
    ' handed over individually.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList)
    ' TaxReturn_IsConfirmNotification and TaxReturn_IsConsentEmailRequired are Is-prefixed check
    ' types. Like the data sections, they go through Clear.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList)
    ' The NonUS return sections run from capital gains to unemployment benefit, with one entry per
    ' income, expense or asset type.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList)
    ' The entries from TaxReturn_OtherInfo through TaxReturn_QualifiedHealthPlan include the PFIC,
    ' pending-proforma and property sections.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_ProformaPendingList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList)
    ' The question-screen, screen-count and question-set entries are handed over together with
    ' TaxReturn_ValidQuestionSet further down.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList)
    ' The residential address, search, simple, SIPP, start and state-filing entries continue the
    ' alphabetical TaxReturn_ run.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheItemList)
    ' TaxReturn_StateFiling and TaxReturn_StateFilingIdentity are separate from the TaxStateFiling
    ' family handled near the end. All three of these families are passed to Clear.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_SubTitleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList)
    ' The US return sections mirror many of the NonUS ones above, such as dividend, interest,
    ' partnership and self-employment. A section added on one side may need a matching line on the
    ' other.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList)
    ' TaxReturn_ValidQuestionSet, VirtualCurrency, WebList and WinScreenList end the TaxReturn_
    ' run.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList)
    ' TaxReturnFile has no underscore, so it is placed after all the TaxReturn_ variants and sits
    ' apart from them.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxReturnFile.CacheItemList)
    ' TaxSelfEmployment and its Expense and Vehicle sub-families all use the US/NonUS split.
    ' TaxSelfEmployment and TaxSelfEmploymentVehicle also have _CodeGen entries.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList)
    ' TaxSelfEmploymentExpense_OtherCodeGen is the code-gen entry for the expense family, and its
    ' name differs from the plain _CodeGen pattern.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList)
    ' TaxStateFiling is handed over as base, _List and _SimpleList.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList)
    ' TaxTrip is handed over as base, _CodeGen and _List, with no simple list.
    ' TaxUnemploymentBenefit, which follows, uses base, _List and _SimpleList.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxTrip.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxTrip_CodeGen.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxTrip_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList)
    ' TaxYear_AddTaxReturnList is the only TaxYear-prefixed entry. It is handled next to the tax
    ' families rather than with CalendarYear at the top.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList)
    ' Timesheet and Timesheet_List are handled near the end because of the name order.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList)
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList)
    ' TopData_TaxReturn is a return-related entry kept outside the TaxReturn_ run because of its
    ' name.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList)
    ' TSJType_Usage is the last list handed over. After this call returns, the sub ends with every
    ' listed CacheItemList passed to Clear and the menu-count flag already set to True.
    DAL.Helpers.Extensions.Clear(Common.Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList)

  End Sub

End Class
End Namespace
