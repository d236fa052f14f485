' Empties a fixed, long set of data layer caches in one pass so that later lookups cannot return
' entries stored before a save. All of the work is in one shared method, ExpireSaveRelatedCache.
' It takes no arguments and keeps no state of its own. It calls Clear on the CacheItemList of each
' cache reached through Common.Helpers.RENNONOR.DataLayer, one statement per cache, and sets the
' IsRefreshMenuCount flag part way through. Nothing here checks which record was saved, so every
' call empties every listed cache, from clients and projects through each tax area to timesheets.
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxReturn_FBARAsset

    ''' <summary>
    ''' Holds only the shared method below, with no fields and nothing to construct, so callers
    ''' invoke CacheExpiry.ExpireSaveRelatedCache directly and may do so from any code that can
    ''' reach the class.
    ''' </summary>
    Public Class CacheExpiry

#Region " Helper Methods "

        ''' <summary>
        ''' Clear cache data related to the save request.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
#Region "Clear ALL list caches here that a save operation could affect."
            ' Each statement empties one cache object through its own CacheItemList, so any cache
            ' not listed here keeps its entries across a save, and a newly added cached query
            ' needs its own line. The lines run in alphabetical order of cache name, apart from
            ' the flag set further down. Nothing is passed from one call to the next, so the order
            ' matters only if a call throws: the method then stops at that line, and every cache
            ' listed after it keeps its old entries.
            Common.Helpers.RENNONOR.DataLayer.Address.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.CalendarYear.CacheItemList.Clear()
            ' The two CCH export logs and their email notification lists are four separate
            ' CacheItemList objects, and each is cleared by its own call rather than through the
            ' log cache it belongs with.
            Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear()
            ' Change log data is cached three ways, as single items, as a list and as a report
            ' list, and all three are emptied here so that no view keeps entries from before the
            ' save while another is reloaded.
            Common.Helpers.RENNONOR.DataLayer.ChangeLog.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ChangeLog_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ChangeLog_ReportList.CacheItemList.Clear()
            ' All eight Client caches are cleared, including search, reminder, team member and
            ' export readiness lists, because the method has no input telling it which client data
            ' the save touched.
            Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear()
            ' DBUser_WebEmailVerify is the only DBUser cache in the sweep; any other user cache
            ' the data layer holds is not touched by this method.
            Common.Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear()
            ' The four EngagementLetter caches, the item, the IsTermsEmailRequired check, the full
            ' list and the simple list, are cleared together, so a cached yes or no answer cannot
            ' outlive the letter data it was computed from.
            Common.Helpers.RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear()
            ' LegacyProject keeps its own item and list caches, apart from the Project family
            ' below, so both sets must be cleared separately.
            Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear()
            ' Every Project cache is emptied, including the KPI performance lists and their
            ' summary forms, so no summary stored before the save can be returned next to freshly
            ' loaded detail rows.
            Common.Helpers.RENNONOR.DataLayer.Project.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Project_ChildList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Project_FileholderList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Project_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Project_RelatedList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Project_SimpleList.CacheItemList.Clear()
            ' The six ProjectEfficiency caches cover the item, the list and breakdowns by client,
            ' project and team member; clearing only the item cache would leave each breakdown
            ' list holding pre-save entries.
            Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList.Clear()
            ' ProjectQuality has eight caches in this sweep: the item, breakdowns by assessor,
            ' team member and team member role, the count, the list, the report list and the to-do
            ' list.
            Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()
            ' The quality count cache is emptied here, and the flag on the next line is raised
            ' straight after it within the same call.
            Common.Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()
            ' IsRefreshMenuCount is set to True on every call, not only when quality data changed,
            ' because the method has no condition around it. Nothing in this method ever sets it
            ' back to False.
            Common.Helpers.RENNONOR.IsRefreshMenuCount = True
            ' Clearing resumes with the remaining ProjectQuality caches; placing the flag between
            ' the count and the list caches has no effect on their result, since none of these
            ' calls reads the flag.
            Common.Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()
            ' From here the Tax caches follow a per-entity pattern: the base cache plus whichever
            ' _CodeGen, _List and _SimpleList variants are listed. The set differs by entity; for
            ' example, TaxAdvanceChildTaxCredit has three lines with no _CodeGen, while TaxAlimony
            ' has six, with paid and received lists each in a full and a simple form.
            Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_SimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxAlimony.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList.Clear()
            ' Capital gain data spans four entities: the gain, the property, the property
            ' improvement and the property rental period. Each is cleared with its own list and
            ' simple list, and only the first two have a _CodeGen cache listed, thirteen calls in
            ' all.
            Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCapitalGain_SimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCompany.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCompany_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxCompany_SimpleList.CacheItemList.Clear()
            ' Dependents, their expenses and their providers each have the full four-cache set,
            ' base, _CodeGen, _List and _SimpleList, giving twelve consecutive calls.
            Common.Helpers.RENNONOR.DataLayer.TaxDependent.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxDependent_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxDependent_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxDependent_SimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear()
            ' Dividends are cached as separate US and NonUS lists, each in a full and a simple
            ' form. With the base and _CodeGen caches, that makes six calls for this one entity;
            ' clearing only the US pair would leave NonUS rows from before the save.
            Common.Helpers.RENNONOR.DataLayer.TaxDividend.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxDividend_USList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear()
            ' TaxEmploymentStockOption splits into US and NonUS lists like dividends but has no
            ' _CodeGen line, so it takes five calls rather than six.
            Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList.Clear()
            ' Expenses are split three ways, FEIE, NonUS and US, each with a list and a simple
            ' list, plus the base cache: seven calls with no _CodeGen among them.
            Common.Helpers.RENNONOR.DataLayer.TaxExpense.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxExpense_USList.CacheItemList.Clear()
            ' The base FBAR caches are cleared here, while the per-return FBAR and FBAR asset
            ' caches come later in the TaxReturn group; all of them are emptied on each call.
            Common.Helpers.RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear()
            ' Gifts have three directions, from a corporation, from a person and to a person, each
            ' with a list and a simple list, plus the base, _CodeGen and TSJTypeCodeGen caches:
            ' nine calls for this entity.
            Common.Helpers.RENNONOR.DataLayer.TaxGift.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxGift_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxGift_FromCorpSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxGift_FromPersonSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxGift_ToPersonSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxHomeHistory_SimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxInterest.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxInterest_USList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear()
            ' Payments mix list caches, IRS, NonUS and US state, each in a full and a simple form,
            ' with four separately named CodeGen caches for US estimate, extension, state
            ' prior-year balance and state refund: eleven calls in all. Adding another payment
            ' cache means adding another line here.
            Common.Helpers.RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear()
            ' PFIC data and PFIC sales are separate entities, each cleared with its list and
            ' simple list, six calls in all.
            Common.Helpers.RENNONOR.DataLayer.TaxPFIC.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPFIC_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPFICSale.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList.Clear()
            ' Names in the property group do not follow one pattern. TaxProperty has _GridList
            ' instead of _List, and TaxPropertyExpense has both _FullList and _List but no
            ' _SimpleList, so a fixed suffix rule would miss or invent names here.
            Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList.Clear()
            ' The TaxReturn caches, one per area of a return, from the base record through each
            ' income, expense, address and consent section, are all cleared whatever area was
            ' saved, since the method receives no hint of which one changed.
            Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_Client.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_CopyFromList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList.Clear()
            ' TaxReturn_FBARAsset is the cache that matches this class's namespace, but it is
            ' cleared in the same sweep as everything else and gets no special handling or
            ' ordering.
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_Health.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_Household.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear()
            ' The two IRS consent caches are separate objects with numbered names, and each is
            ' cleared by its own line.
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_ProformaPendingList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear()
            ' The question screen cache and its count cache are cleared side by side, like
            ' ProjectQuality_Count above; unlike that count, no flag is raised for this one.
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_SubTitleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
            ' TaxReturnFile is a separate cache from the TaxReturn_ family despite the shared
            ' prefix, and no list variant of it is listed.
            Common.Helpers.RENNONOR.DataLayer.TaxReturnFile.CacheItemList.Clear()
            ' Self-employment data spans three entities: the business, its expenses and its
            ' vehicles. Each is split into US and NonUS lists, each in a full and a simple form.
            ' The business and vehicle entities add a _CodeGen cache, while expenses have an
            ' OtherCodeGen cache instead, making six calls per entity and eighteen in all.
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear()
            ' TaxStateFiling and its lists are cleared in addition to TaxReturn_StateFiling and
            ' TaxReturn_StateFilingIdentity above; the two families are separate caches, and
            ' emptying one does not stand in for the other.
            Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxTrip.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxTrip_CodeGen.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxTrip_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear()
            ' The add-tax-return list for a tax year is cleared too, so a list of returns that can
            ' be added is not reused after a save changes the returns.
            Common.Helpers.RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList.Clear()
            ' Timesheet caches are outside the tax return data but still in the sweep, so any call
            ' to this method also drops cached timesheet items and lists.
            Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
            Common.Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()
            ' TopData_TaxReturn is cleared with the rest; it is the only TopData cache this method
            ' touches.
            Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
            ' This is the last cache cleared. Only when this line returns has every listed cache
            ' been emptied, and a failure on any earlier line leaves this one with its old
            ' entries.
            Common.Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
#End Region
        End Sub

#End Region

    End Class

End Namespace
