' Clears cached data-layer results across the whole tax-return domain, not only education
' expenses, by calling Clear on the CacheItemList of each type named under
' Helpers.RENNONOR.DataLayer. The one shared method, ExpireSaveRelatedCache, takes no arguments,
' returns nothing and keeps no state of its own. Everything it touches is shared state on those
' data-layer types, plus one flag, IsRefreshMenuCount, on Helpers.RENNONOR. Its statements run top
' to bottom and no call passes a result to the next, so the order follows type names rather than
' any data flow.
Imports TELRAREL.Common.DAL.Silos.TaxReturn_EducationExpense
Imports TELRAREL.Common.DAL.Helpers.Extensions

Namespace DAL.Silos.TaxReturn_EducationExpense
  ''' <summary>
  ''' Cache expiry for the tax return education expense silo. It has no state of its own and only
  ''' acts on data set lists held under Helpers.RENNONOR.DataLayer.
  ''' </summary>
  Public Class CacheExpiry

#Region " Public Shared Functions "

    ''' <summary>
    ''' The sweep runs in one pass with no Try block. If any Clear throws, execution stops there,
    ''' and every list after that call stays as it was, along with the IsRefreshMenuCount assignment
    ''' if it has not been reached yet. Calling it twice just repeats the same calls, since nothing
    ''' records whether a sweep already ran. Visual Basic lets a call with no arguments omit its
    ''' parentheses, so the Clear and Clear() lines do the same thing.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

      'expire cache which does no good if not same DB server 
      Helpers.RENNONOR.DataLayer.Address.CacheItemList.Clear
      ' CalendarYear follows Address at the head of a list kept in rough name order. A new
      ' data-layer type can be slotted in by name, because no line here depends on an earlier one.
      Helpers.RENNONOR.DataLayer.CalendarYear.CacheItemList.Clear
      ' Both CCH export logs, client and tax return, are cleared together with the email
      ' notification list beside each. These four are separate types with their own CacheItemList,
      ' so each needs its own line.
      Helpers.RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear()
      ' ChangeLog is cleared along with its list and report-list variants, which this method
      ' reaches as separate types. Dropping one of these lines would leave that variant's entries
      ' in place after a sweep.
      Helpers.RENNONOR.DataLayer.ChangeLog.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.ChangeLog_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.ChangeLog_ReportList.CacheItemList.Clear()
      ' The Client group covers the entity plus its CCH export, list, efficiency, ready-to-send,
      ' search, reminder and team-member views. This method never reaches one variant through
      ' another, so every view must be listed.
      Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear()
      ' DBUser_WebEmailVerify is the only DBUser-prefixed type this method clears.
      Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear()
      ' The EngagementLetter entity, its terms-email check and its two list forms are cleared in
      ' one run, so the check and the lists are emptied by the same sweep.
      Helpers.RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear()
      ' LegacyProject and its list are a pair; clearing only the base would leave the list's
      ' entries untouched by this method.
      Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear
      ' Project and its list views open the Project_ run. The KPI, pipeline, fileholder, related
      ' and simple lists that follow all carry the same prefix and sit in this block.
      Helpers.RENNONOR.DataLayer.Project.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Project_ChildList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear()
      ' The DIH and DIR KPI performance lists come in plain, summary, by-complexity and
      ' by-team-member forms. Each form is its own type here, so each is cleared separately.
      Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Project_FileholderList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Project_List.CacheItemList.Clear()
      ' The pipeline performance lists come in two forms, by team role and plain, and each is
      ' cleared on its own line.
      Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Project_RelatedList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Project_SimpleList.CacheItemList.Clear()
      ' ProjectEfficiency is cleared with its by-client, by-project, by-team-member, list and
      ' team-member-performance forms. Client_ProjectEfficienyList is a separate type under the
      ' Client prefix and is cleared in that group, not here.
      Helpers.RENNONOR.DataLayer.ProjectEfficiency.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList.Clear()
      ' The ProjectQuality group is split in two by the flag assignment below: the base and its
      ' by-assessor, by-team-member, by-role and count forms come first, and the list, report and
      ' to-do forms come after.
      Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()
      ' The ProjectQuality count cache is cleared just before the menu-count flag is raised, so by
      ' the time IsRefreshMenuCount is True, this count's entries are already gone.
      Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()
      ' This is the only assignment in the method and the only line that is not a Clear call.
      ' Because it sits mid-sweep, an exception from any Clear above it leaves the flag unchanged.
      ' Nothing in this method sets it back to False.
      Helpers.RENNONOR.IsRefreshMenuCount = True
      ' The remaining ProjectQuality lists are cleared after the flag is set. Their place after
      ' the assignment does not change what they clear.
      Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()
      ' From here on the sweep covers Tax types, many of which come as a base plus _CodeGen, _List
      ' and _SimpleList forms, or as US and NonUS splits. Every form present is named on its own
      ' line.
      Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_SimpleList.CacheItemList.Clear()
      ' Alimony is split by direction. Paid and received each have a list and a simple list,
      ' giving six lines with the base and its CodeGen form.
      Helpers.RENNONOR.DataLayer.TaxAlimony.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList.Clear()
      ' Capital gains are cleared at four levels in turn: the gain, the property, the property's
      ' improvements and its rental periods, each with a list and a simple list. CodeGen forms
      ' appear only for the first two levels.
      Helpers.RENNONOR.DataLayer.TaxCapitalGain.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxCapitalGain_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxCapitalGain_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxCapitalGain_SimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxCharityContribution.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList.Clear()
      ' TaxCompany has no _CodeGen form in this sweep, only its base, list and simple list.
      Helpers.RENNONOR.DataLayer.TaxCompany.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxCompany_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxCompany_SimpleList.CacheItemList.Clear()
      ' Dependents are cleared together with their expense and provider types, and all three
      ' include a _CodeGen form here.
      Helpers.RENNONOR.DataLayer.TaxDependent.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxDependent_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxDependent_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxDependent_SimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxDependentExpense.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear()
      ' Dividends have no plain _List. Instead the US and NonUS sides each get a list and a simple
      ' list, so any new region-specific list needs its own line.
      Helpers.RENNONOR.DataLayer.TaxDividend.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxDividend_USList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear()
      ' TaxEmployer and TaxEmployment each have the full base, CodeGen, list and simple-list set.
      ' TaxEmploymentStockOption below has the US/NonUS split but no _CodeGen form.
      Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList.Clear()
      ' Expenses are split three ways, FEIE, NonUS and US, each with a list and an expense simple
      ' list. The base TaxExpense has no _CodeGen form.
      Helpers.RENNONOR.DataLayer.TaxExpense.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxExpense_USList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear()
      ' Gifts are split into FromCorp, FromPerson and ToPerson, each with a list and a simple
      ' list. TaxGift_TSJTypeCodeGen is a second CodeGen type beside TaxGift_CodeGen and is
      ' cleared too.
      Helpers.RENNONOR.DataLayer.TaxGift.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxGift_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxGift_FromCorpList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxGift_FromCorpSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxGift_FromPersonList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxGift_FromPersonSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxGift_ToPersonList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxGift_ToPersonSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList.Clear
      ' TaxHomeHistory and TaxHousehold each carry the full four-form set of base, CodeGen, list
      ' and simple list.
      Helpers.RENNONOR.DataLayer.TaxHomeHistory.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxHomeHistory_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxHomeHistory_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxHomeHistory_SimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear()
      ' Interest follows the same pattern as dividends: a base and CodeGen, then US and NonUS
      ' lists with their simple lists.
      Helpers.RENNONOR.DataLayer.TaxInterest.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxInterest_USList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear()
      ' Payments span eleven lines: IRS, NonUS and US state lists with their simple lists, plus
      ' four separate CodeGen types for US estimates, extensions, state prior-year balances and
      ' state refunds. There is no plain TaxPayment_CodeGen.
      Helpers.RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear()
      ' TaxPFIC and TaxPFICSale each have a base, a list and a simple list, with no CodeGen form.
      Helpers.RENNONOR.DataLayer.TaxPFIC.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxPFIC_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxPFICSale.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList.Clear()
      ' TaxProperty uses a _GridList in place of a plain _List. TaxPropertyExpense has a _FullList
      ' beside its _List and no simple list.
      Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList.Clear()
      ' The TaxReturn block is the largest part of the sweep: the return itself plus 102 section
      ' and view types, from TaxReturn_AdvanceChildTaxCredit through TaxReturn_WinScreenList, each
      ' cleared on its own line.
      Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_Client.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_CopyFromList.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear()
      ' TaxReturn_EducationExpense, whose name this silo shares, is cleared here in name order
      ' with no special handling.
      Helpers.RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_Health.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_Household.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_ProformaPendingList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear()
      ' The question screen, its count, the question set and the valid question set further down
      ' are four separate types, so each is cleared on its own line.
      Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear
      ' Client_ReadyToSendToCCH is a separate type cleared in the Client group. Both ready-to-send
      ' types are emptied in the same sweep.
      Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear
      ' TaxReturn_StateFiling and TaxReturn_StateFilingIdentity are cleared here. The
      ' TaxStateFiling types further down are separate and get their own lines.
      Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_SubTitleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
      ' TaxReturnFile has no underscore after TaxReturn, so it sorts after the TaxReturn_ block,
      ' but it is still cleared in the same pass.
      Helpers.RENNONOR.DataLayer.TaxReturnFile.CacheItemList.Clear
      ' Self-employment is cleared at three levels, the business, its expenses and its vehicles,
      ' each with US and NonUS lists. The expense level has an OtherCodeGen form in place of a
      ' plain _CodeGen.
      Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear()
      ' TaxStateFiling has a base, a list and a simple list, with no CodeGen form.
      Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear()
      ' TaxTrip has a base, a CodeGen and a list, but no simple list.
      Helpers.RENNONOR.DataLayer.TaxTrip.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxTrip_CodeGen.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxTrip_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear
      Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear()
      ' TaxYear_AddTaxReturnList is the only TaxYear-prefixed type this method clears.
      Helpers.RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList.Clear
      ' Both timesheet types, the base and its list, are cleared together.
      Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
      ' TSJType_Usage is the final Clear. Once this line runs, every list named above has already
      ' been cleared and the flag set, because the calls run strictly in sequence.
      Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()

    End Sub

#End Region

  End Class
End Namespace
