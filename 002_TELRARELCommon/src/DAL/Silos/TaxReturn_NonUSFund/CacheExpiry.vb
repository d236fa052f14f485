' Empties a long, fixed set of in-memory cache lists across the data layer and raises one refresh
' flag, all in a single Shared call. Each line reaches a type under
' TELRAREL.Common.Helpers.RENNONOR.DataLayer and calls Clear on its CacheItemList, so after the
' call none of the listed caches holds entries it had before. The set reaches well beyond this
' namespace's own topic, taking in client, project, timesheet and every tax-return section. The
' method takes no input and branches on nothing, so every call clears the same lists whatever was
' just saved. The calls run one after another with no error handling, so their order decides what
' has been cleared when something fails partway.
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxReturn_NonUSFund
  ''' <summary>
  ''' Holds one Shared method and no fields or instance state, so callers use
  ''' CacheExpiry.ExpireSaveRelatedCache() directly and an instance would add nothing.
  ''' </summary>
  Public Class CacheExpiry
    ''' <summary>
    ''' Gets its effect purely through side effects on shared cache lists and the RENNONOR flag;
    ''' nothing is returned. There is no Try/Catch, so if any Clear throws, the exception goes
    ''' straight to the caller, every list above that line stays cleared, and every list below it
    ''' keeps its old entries. The clears are separate steps rather than one operation, so code
    ''' reading these caches while this runs can see some lists already emptied and others not yet
    ''' touched.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
      ' The list is in alphabetical order of type name, with the flag assignment as the one
      ' interruption, which makes it quick to check whether a given data-layer type is already
      ' covered. Only types named here are cleared; a new cached type that should be emptied with
      ' the rest needs its own line, or its entries survive this call.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Address.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.CalendarYear.CacheItemList.Clear()
      ' The CCH export logs come in pairs, each log followed by its email notification list, and
      ' both halves are cleared here so neither keeps entries the other has lost.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear()
      ' ChangeLog has three separate cache entries: the single record, the list and the report
      ' list. Each has its own CacheItemList, so clearing the record does not empty the other two
      ' and each needs its own line.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog_ReportList.CacheItemList.Clear()
      ' The Client block covers the single client entry plus its export, list, efficiency,
      ' ready-to-send, search, reminder and team-member views. All are emptied in the same pass,
      ' so none of these views keeps entries from before the call.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear()
      ' DBUser_WebEmailVerify stands alone, with no list or simple-list companion in this
      ' sequence.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear()
      ' EngagementLetter is cleared together with its yes/no-style IsTermsEmailRequired entry and
      ' both list forms, so a cached answer cannot outlast the letter entries it sits beside.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear()
      ' LegacyProject and its list are kept apart from the Project block below; clearing one
      ' family does not touch the other.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear()
      ' The Project block mixes plain lists (child, related, simple, current simple, fileholder)
      ' with the performance and pipeline lists below. Each is a separate cache, so every variant
      ' is named on its own line.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_ChildList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear()
      ' The KPI performance lists come in detail, summary, by-complexity and by-team-member forms.
      ' Each form has its own CacheItemList, so clearing the detail list leaves the summary list
      ' untouched; all forms are listed so they are emptied in one pass.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_FileholderList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_List.CacheItemList.Clear()
      ' The pipeline performance lists, both by team role and overall, are cleared here alongside
      ' the KPI lists, so a project-level save empties every cached performance view in this
      ' block.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_RelatedList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_SimpleList.CacheItemList.Clear()
      ' ProjectEfficiency is cleared along with its by-client, by-project, by-team-member, plain
      ' and team-member-performance lists, in the same way as the Project block.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList.Clear()
      ' The ProjectQuality family is split around the flag assignment: the entry, the assessor and
      ' team-member breakdowns and the count are cleared above it, and the list, report and to-do
      ' forms below it.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()
      ' ProjectQuality_Count is the last cache cleared before the flag is raised, so by the time
      ' IsRefreshMenuCount becomes True that count cache is already empty.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()
      ' Raising IsRefreshMenuCount is the only step here that sets a value instead of clearing a
      ' list. The method only ever sets it to True and never resets it. Because it sits
      ' mid-sequence, the flag is already True if any later Clear throws, while the caches after
      ' this line still hold their entries.
      TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
      ' The remaining ProjectQuality list, report and to-do caches are cleared after the flag, so
      ' they are emptied only if nothing above has thrown.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()
      ' The Tax* types from here mostly follow one pattern: a base entry, sometimes a _CodeGen
      ' entry, a _List and a _SimpleList. Every member of each pattern is cleared, not only the
      ' base entry, because each one is a separate cache.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony.CacheItemList.Clear()
      ' The _CodeGen caches, first seen here with TaxAlimony, are emptied along with the data
      ' lists, so they are reset in the same call as the records they sit beside.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList.Clear()
      ' Alimony is split into paid and received, each with a full and a simple list; both
      ' directions are cleared whatever side was saved.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList.Clear()
      ' TaxCapitalGain is followed by its property, property improvement and property
      ' rental-period sub-families. Each has its own base, list and simple-list caches, so all
      ' three levels are emptied in this pass.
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
      ' TaxCharityContribution follows the usual four-part pattern of base, _CodeGen, _List and
      ' _SimpleList.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCompany.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCompany_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCompany_SimpleList.CacheItemList.Clear()
      ' Dependents have three related families (dependent, dependent expense and dependent
      ' provider), each with the full four-part pattern, so twelve separate caches are cleared
      ' here.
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
      ' Dividend lists are split into NonUS and US halves, each with a full and a simple list.
      ' Both halves are cleared on every call, so a change on one side never leaves the other
      ' side's cache in place.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear()
      ' Employer, employment and employment stock option are separate families. Stock options
      ' follow the NonUS/US split rather than a single list.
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
      ' TaxExpense has three subsets (FEIE, NonUS and US), each with a full list and a simple
      ' list, in addition to the base entry.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USList.CacheItemList.Clear()
      ' TaxFBAR uses the plain four-part pattern.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear()
      ' Gifts are split three ways (from a company, from a person and to a person), each with full
      ' and simple lists, plus TaxGift_TSJTypeCodeGen, which sorts after ToPerson in this order.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList.Clear()
      ' Home history and household are neighbouring families, each with base, _CodeGen, _List and
      ' _SimpleList caches.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear()
      ' Interest repeats the NonUS/US split used for dividends, with a full and a simple list per
      ' side.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList.Clear()
      ' TaxIRAContribution follows the four-part pattern.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear()
      ' TaxPayment is the widest Tax* family here: IRS, NonUS and US-state lists, each with simple
      ' variants, plus several separate US _CodeGen caches for estimates, extensions, prior-year
      ' balances and refunds. Every one is cleared, including the _CodeGen entries.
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
      ' PFIC and PFIC sale are two families, each with a base, list and simple-list cache but no
      ' _CodeGen.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList.Clear()
      ' TaxProperty has a grid list rather than a plain list. TaxPropertyExpense has both a
      ' FullList and a List, which are distinct caches, and both are cleared.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear()
      ' TaxPropertyImprovement follows the four-part pattern.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList.Clear()
      ' The TaxReturn_ block is the longest run in the method, with one cache per section, report
      ' or check of a tax return. Nothing is skipped based on which section changed; every listed
      ' section cache is emptied on each call.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Client.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CopyFromList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear()
      ' Both the data submission report and its separate 'required' entry are cleared, as are the
      ' frontload checklist report and the date-left-US entry nearby.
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
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Health.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Household.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList.Clear()
      ' The IRS-related entries cover the IP PIN, two consent caches, stimulus payments and the
      ' IRA account. Each is its own cache, so consent 1 and consent 2 are cleared separately.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear()
      ' These two entries hold per-return checks rather than lists, and they are cleared like
      ' every other cache, so the next read does not find the answers cached before this call.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList.Clear()
      ' The NonUS section caches run from capital gains to unemployment benefit and mirror the US
      ' caches further down. Both sets are cleared in full on every call.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear()
      ' This entry matches the namespace name, but it is treated exactly like the rest: one Clear
      ' in alphabetical position, with no special ordering or extra step.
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
      ' The proforma-pending, property and qualified-health-plan caches sit between the NonUS and
      ' US runs only because of the alphabetical order.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ProformaPendingList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear()
      ' The question-screen entry, its count and the question set are separate caches, so clearing
      ' the screen alone would leave the count and the set filled.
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
      ' The US section caches mirror the NonUS run above and add US-only sections such as
      ' government payments, retirement, student loan and travel.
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
      ' The valid-question-set, virtual-currency, web-list and win-screen caches close the
      ' TaxReturn_ run.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
      ' TaxReturnFile has no underscore and is a separate type from the TaxReturn_ entries above.
      ' It is cleared on its own line because none of those clears reach it.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturnFile.CacheItemList.Clear()
      ' Self-employment has three families (the business, its expenses and its vehicles), each
      ' split into NonUS and US lists with simple variants. Expenses use an OtherCodeGen entry
      ' instead of a plain _CodeGen.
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
      ' TaxStateFiling is a separate family from the TaxReturn_StateFiling entries above and has
      ' its own base, list and simple-list caches.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear()
      ' TaxTrip has a base, _CodeGen and _List but no simple list; unemployment benefit has a
      ' base, list and simple list but no _CodeGen.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxTrip.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxTrip_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxTrip_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear()
      ' TaxYear_AddTaxReturnList is a single cache with no companions, cleared in its alphabetical
      ' place.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList.Clear()
      ' Timesheet and its list are outside the tax-return topic but are still cleared on every
      ' call.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()
      ' TopData_TaxReturn and TSJType_Usage are the last two clears. A new cache added in
      ' alphabetical order near the end of the list goes around here.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
    End Sub

  End Class
End Namespace
