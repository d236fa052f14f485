Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_StateFiling
''' <summary>
''' Holds the cache expiry for the TaxReturn_StateFiling silo. It keeps no state of its own.
''' Everything it changes lives on RENNONOR, so the effect is shared by every caller of that state.
''' </summary>
Public Class CacheExpiry
    ''' <summary>
    ''' Empties the cache list of every data-layer type below and marks the menu counts for refresh.
    ''' The method is Shared and takes no arguments, and no Clear is given a key or identifier.
    ''' Nothing therefore limits the clearing to the saved return, and each list is emptied in full.
    ''' The steps run in sequence with no error handling. An exception from any Clear ends the
    ''' method there. Lists cleared before it stay cleared, and nothing is restored.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' The entries are sorted by type name, ignoring case. For example,
        ' TaxGift_ToPersonSimpleList precedes TaxGift_TSJTypeCodeGen. Project_ and TaxReturn_
        ' types precede ProjectEfficiency and TaxReturnFile, because the underscore sorts before
        ' letters. Only the menu-count flag breaks this order. Keep new entries in the same order
        ' so that a duplicate or a missing type shows up beside its neighbours.
        RENNONOR.DataLayer.Address.CacheItemList.Clear
        ' Type names are compared ignoring case, which is why CalendarYear comes before
        ' CCHClientExportLog: "ca" sorts before "cc". A case-sensitive ordinal sort would reverse
        ' the pair, because capital C sorts before lowercase a. Check new entries against this
        ' case-ignoring rule rather than by eye.
        RENNONOR.DataLayer.CalendarYear.CacheItemList.Clear
        ' Clear is written without parentheses, which Visual Basic accepts for a call that takes
        ' no arguments. Each of these lines therefore runs a method on the list. None of them only
        ' reads a property, and none returns a value this method uses.
        RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear
        RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear
        RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear
        RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear
        RENNONOR.DataLayer.ChangeLog.CacheItemList.Clear
        RENNONOR.DataLayer.ChangeLog_List.CacheItemList.Clear
        RENNONOR.DataLayer.ChangeLog_ReportList.CacheItemList.Clear
        ' No Clear reads a result or condition from another, so the order of these lines decides
        ' only what is left behind if one throws. For example, if this Client clear threw, Address
        ' through ChangeLog_ReportList would already be empty. This list, every list after it, and
        ' the menu-count flag line would not run.
        RENNONOR.DataLayer.Client.CacheItemList.Clear
        RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear
        RENNONOR.DataLayer.Client_List.CacheItemList.Clear
        ' Client_ProjectEfficienyList sorts into the Client block by its full name, away from the
        ' ProjectEfficiency_ lists further down. When checking which efficiency data this method
        ' empties, look in both places.
        RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear
        RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear
        RENNONOR.DataLayer.Client_Search.CacheItemList.Clear
        RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear
        RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear
        RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear
        RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear
        RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear
        RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear
        RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear
        RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear
        RENNONOR.DataLayer.Project.CacheItemList.Clear
        RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear
        RENNONOR.DataLayer.Project_ChildList.CacheItemList.Clear
        RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear
        ' Within the KPI lists the sort goes character by character past the shared prefix. DIH
        ' comes before DIR because h precedes r. Inside each group, ByProjectComplexitySummaryList
        ' or ByTeamMember... precede List, which precedes SummaryList, because b < l < s.
        RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList.Clear
        RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList.Clear
        RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList.Clear
        RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear
        RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear
        RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList.Clear
        RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList.Clear
        RENNONOR.DataLayer.Project_FileholderList.CacheItemList.Clear
        RENNONOR.DataLayer.Project_List.CacheItemList.Clear
        RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList.Clear
        RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList.Clear
        RENNONOR.DataLayer.Project_RelatedList.CacheItemList.Clear
        RENNONOR.DataLayer.Project_SimpleList.CacheItemList.Clear
        ' The ProjectEfficiency types are distinct from Project and from
        ' Client_ProjectEfficienyList. Clearing any of those does not reach these lists, so each
        ' needs its own line here.
        RENNONOR.DataLayer.ProjectEfficiency.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear
        ' This flag sits between two ProjectQuality clears rather than at the end of the method.
        ' Every Clear above it has already run when it is set, and none below it has. Nothing here
        ' catches exceptions, so if a later Clear throws, the menu counts are still marked for
        ' refresh while the lists after the failing one keep their old entries. Moving the flag to
        ' the end would change that: a failure anywhere would then leave it unset.
        RENNONOR.IsRefreshMenuCount = True
        ' A new ProjectQuality_ type whose name sorts after Count belongs below the flag line,
        ' which keeps the alphabetical order. It will then be cleared only after the menu counts
        ' are marked, as these three are.
        RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear
        ' Most Tax entities below appear as a base type followed by suffixed variants such as
        ' _CodeGen, _List and _SimpleList, but not every entity has all of them.
        ' TaxAdvanceChildTaxCredit has no _CodeGen line, so the suffix pattern alone cannot tell
        ' whether a type belongs in this method.
        RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.CacheItemList.Clear
        RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_SimpleList.CacheItemList.Clear
        ' Alimony data is reached through two sets of types. These TaxAlimony lists are one, and
        ' TaxReturn_AlimonyPaid and TaxReturn_AlimonyReceived in the TaxReturn_ block are the
        ' other. This method empties both, so neither keeps entries from before the call.
        RENNONOR.DataLayer.TaxAlimony.CacheItemList.Clear
        RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGain.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGain_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGain_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGain_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCharityContribution.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCompany.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCompany_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCompany_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDependent.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDependent_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDependent_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDependent_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDependentExpense.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDividend.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList.Clear
        ' NonUS variants sort before US ones because n precedes u, and _CodeGen sorts before both
        ' because c comes first. The same order holds for TaxInterest, TaxPayment,
        ' TaxSelfEmployment, TaxSelfEmploymentExpense and TaxSelfEmploymentVehicle below.
        RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDividend_USList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear
        RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear
        RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxEmploymentStockOption.CacheItemList.Clear
        RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxEmploymentStockOption_USList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxExpense.CacheItemList.Clear
        ' FEIEExpenseSimpleList comes before FEIEList because, after the shared "FEIE", e precedes
        ' l. Each NonUS and US pair follows the same rule: its ExpenseSimpleList comes before its
        ' List.
        RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxExpense_USList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear
        RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxGift.CacheItemList.Clear
        RENNONOR.DataLayer.TaxGift_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxGift_FromCorpList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxGift_FromCorpSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxGift_FromPersonList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxGift_FromPersonSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxGift_ToPersonList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxGift_ToPersonSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxHomeHistory.CacheItemList.Clear
        RENNONOR.DataLayer.TaxHomeHistory_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxHomeHistory_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxHomeHistory_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear
        RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxInterest.CacheItemList.Clear
        RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxInterest_USList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList.Clear
        ' TaxIRAContribution follows TaxInterest because, ignoring case, "in" precedes "ir". A
        ' case-sensitive ordinal sort would put IRA first, since capital R sorts before lowercase
        ' n.
        RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear
        RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear
        ' Code-generation types are sorted in among the list types by full name, not grouped by
        ' kind. After "USState", List, PriorYearBalanceCodeGen, RefundCodeGen and SimpleList
        ' follow one another because l < p < r < s.
        RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear
        ' TaxPFIC follows TaxPayment because "pa" sorts before "pf" when case is ignored. A
        ' case-sensitive sort would put PFIC first, since capital F sorts before lowercase a.
        RENNONOR.DataLayer.TaxPFIC.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPFIC_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPFICSale.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear
        RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList.Clear
        ' The TaxReturn_ types form their own block, separate from the entity types above.
        ' TaxReturn_Client, for example, is a different type from Client, so clearing one here
        ' does nothing to the other.
        RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_Client.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_CopyFromList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_Health.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_Household.CacheItemList.Clear
        ' TaxReturn_HSAContribution follows TaxReturn_Household because, ignoring case, "ho"
        ' precedes "hs". In a case-sensitive order the capital S would put HSA before Health,
        ' HomeHistory and Household.
        RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear
        ' IRSConsent1 and IRSConsent2 differ only in their final digit, so 1 sorts before 2. Both
        ' follow IRAAccount because a precedes s after the shared "IR".
        RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_ProformaPendingList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear
        ' A name that is a prefix of another sorts first, so QuestionScreen comes before
        ' QuestionScreenCount. QuestionScreenCount then comes before QuestionSet because "sc"
        ' precedes "se".
        RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_Search.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_Start.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_SubTitleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear
        ' The US return sections follow TermsConsent because t precedes u. ValidQuestionSet,
        ' VirtualCurrency, WebList and WinScreenList come after them because v and w follow u. The
        ' US block therefore sits between other TaxReturn_ types, not at the end of them.
        RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturnFile.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList.Clear
        ' OtherCodeGen sits between the NonUS and US lists because n < o < u. As with TaxPayment,
        ' code-generation entries are placed by name, not collected at the end of their entity.
        RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear
        ' The TaxStateFiling lists are cleared as well as TaxReturn_StateFiling and
        ' TaxReturn_StateFilingIdentity above. Leaving either group out would keep whatever that
        ' group held before this method ran.
        RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear
        RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxTrip.CacheItemList.Clear
        RENNONOR.DataLayer.TaxTrip_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxTrip_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear
        RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear
        ' TaxYear_AddTaxReturnList follows TaxUnemploymentBenefit because u precedes y. It comes
        ' before Timesheet because "ta" sorts before "ti".
        RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList.Clear
        ' Timesheet, TopData_TaxReturn and TSJType_Usage close the list in the order "ti", "to",
        ' "ts". A case-sensitive sort would move TSJType_Usage ahead of both, because capital S
        ' sorts before lowercase i and o.
        RENNONOR.DataLayer.Timesheet.CacheItemList.Clear
        RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear
        RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear
        ' The method returns nothing once this line runs. A caller knows every list was emptied
        ' only because no exception came back, and the flag set earlier stays True for whatever
        ' reads it next.
        RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear

    End Sub
End Class
End Namespace
