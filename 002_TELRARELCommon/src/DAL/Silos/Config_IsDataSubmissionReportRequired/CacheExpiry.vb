' Empties a fixed set of caches and raises one refresh flag, so that later reads of the data
' behind them do not reuse entries held before the call. Control runs straight through one routine
' with no conditions, arguments or return value. Each step calls Clear on the CacheItemList of one
' member of RENNONOR.DataLayer. The only state involved is what RENNONOR exposes, so the effect
' shows up wherever those lists or RENNONOR.IsRefreshMenuCount are read next.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Config_IsDataSubmissionReportRequired
''' <summary>
''' Holds a single Shared routine and no state of its own, so it is never instantiated. Every cache
''' it touches is reached through RENNONOR rather than through anything passed in, which means one call
''' affects every later reader of those caches, not just the code that made the call. Despite the
''' namespace it sits in, the routine is not limited to data-submission-report data: it clears
''' client, tax return, project, tax detail, user, security, configuration, scheduling, error log
''' and website action caches in one pass.
''' </summary>
Public Class CacheExpiry
  ''' <summary>
  ''' The steps run in source order with no error handling, so if any Clear throws, the exception
  ''' reaches the caller and every list after it keeps its contents. The one step that is not a
  ''' Clear sets RENNONOR.IsRefreshMenuCount to True right after ProjectQuality_Count is emptied;
  ''' nothing here sets it back. Nothing is reloaded, and the lists are left empty. Because each
  ''' member is named by hand rather than found by enumeration, a new cached member of
  ''' RENNONOR.DataLayer is cleared by this pass only once its own Clear line is added here.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()

    'CalendarYear
    RENNONOR.DataLayer.CalendarYear.CacheItemList.Clear()

    'CCHClientExportLog (Process Related)
    RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear()

    'CCHClientExportLog_EmailNotificationList (Process Related)
    RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear()

    'CCHTaxReturnExportLog (Process Related)
    RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear()

    'CCHTaxReturnExportLog_EmailNotificationList (Process Related)
    RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear()

    'Client (BECAUSE OF WebEnabledYN -- which is "pulled" on Tax Return screen)
    RENNONOR.DataLayer.Client.CacheItemList.Clear()

    'Client_CCHExport (Process Related)
    RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear()

    'Client_List - because of currently effected tax returns (menu cache)
    RENNONOR.DataLayer.Client_List.CacheItemList.Clear()

    'Client_ReadyToSendToCCH (countdown -- currently does not expire -- but list updates do)
    RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear()

    'Client_Search (only refresh because a new client is added or created or client is "deleted")
    RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()

    'Client_TaxReturnReminderList (Process Related)
    RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear()

    'Client_TeamMemberList
    RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear()

    'DBUser_Internal
    RENNONOR.DataLayer.DBUser_Internal.CacheItemList.Clear()

    'DBUser_Search (because of SearchNotes)
    RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()

    'DBUser_SimpleList (refresh before due to sorting requirements)
    RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()

    'DBUser_WebEmailVerify
    RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear()

    'EngagementLetter_IsTermsEmailRequired
    RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear()

    'EventLog_CCHClientExport
    RENNONOR.DataLayer.EventLog_CCHClientExport.CacheItemList.Clear()

    'EventLog_CCHTaxReturnExport
    RENNONOR.DataLayer.EventLog_CCHTaxReturnExport.CacheItemList.Clear()

    'EventLog_CCHTaxReturnImport
    RENNONOR.DataLayer.EventLog_CCHTaxReturnImport.CacheItemList.Clear()

    'FileRef_OrphanList (cleared with tax return refresh) 
    RENNONOR.DataLayer.FileRef_OrphanList.CacheItemList.Clear()

    'LegacyProject (cleared with tax return refresh)
    RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear()

    'LegacyProject_List (cleared with tax return refresh)
    RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear()

    'Project_AtRiskList (cleared with tax return and project refresh)
    RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()

    'Project_CurrentSimpleList (cleared with tax return and project refresh)
    RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear()

    'ProjectEfficiency_ByClientList (Breaks with different formats)
    RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear()

    'ProjectEfficiency_ByProjectList (Breaks with different formats)
    RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear()

    'ProjectEfficiency_ByTeamMemberList (Breaks with different formats)
    RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear()

    'ProjectEfficiency_List (Breaks with different mode / display formats)
    RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear()

    'ProjectQuality
    RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()

    'ProjectQuality_ByAssessorList
    RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()

    'ProjectQuality_ByTeamMemberList
    RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()

    'ProjectQuality_ByTeamMemberRoleList
    RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()

    'ProjectQuality_Count
    RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()

    'Refresh TeamMember Quality Review Count
    RENNONOR.IsRefreshMenuCount = True

    'ProjectQuality_List
    RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()

    'ProjectQuality_ReportList
    RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()

    'TaxAlimony
    RENNONOR.DataLayer.TaxAlimony.CacheItemList.Clear()

    'TaxAlimony_CodeGen
    RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList.Clear()

    'TaxAlimony_PaidList
    RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList.Clear()

    'TaxAlimony_PaidSimpleList
    RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList.Clear()

    'TaxAlimony_ReceivedList
    RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList.Clear()

    'TaxAlimony_ReceivedSimpleList
    RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList.Clear()

    'TaxCapitalGainProperty
    RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()

    'TaxCapitalGainProperty_CodeGen
    RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()

    'TaxCapitalGainProperty_List
    RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()

    'TaxCapitalGainProperty_SimpleList
    RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()

    'TaxDependentExpense
    RENNONOR.DataLayer.TaxDependentExpense.CacheItemList.Clear()

    'TaxDependentExpense_CodeGen
    RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList.Clear()

    'TaxDependentExpense_List
    RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList.Clear()

    'TaxDependentExpense_SimpleList
    RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList.Clear()

    'TaxDependentProvider
    RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear()

    'TaxDependentProvider_CodeGen
    RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear()

    'TaxDependentProvider_List
    RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear()

    'TaxDependentProvider_SimpleList
    RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear()

    'TaxDividend
    RENNONOR.DataLayer.TaxDividend.CacheItemList.Clear()

    'TaxDividend_CodeGen
    RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList.Clear()

    'TaxDividend_NonUSList
    RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList.Clear()

    'TaxDividend_NonUSSimpleList
    RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear()

    'TaxDividend_USList
    RENNONOR.DataLayer.TaxDividend_USList.CacheItemList.Clear()

    'TaxDividend_USSimpleList
    RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear()

    'TaxEmployer
    RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()

    'TaxEmployer_CodeGen
    RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()

    'TaxEmployer_List
    RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()

    'TaxEmployer_SimpleList
    RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()

    'TaxEmployment
    RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear()

    'TaxEmployment_CodeGen
    RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear()

    'TaxEmployment_List
    RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear()

    'TaxEmployment_SimpleList
    RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear()

    'TaxExpense
    RENNONOR.DataLayer.TaxExpense.CacheItemList.Clear()

    'TaxExpense_FEIEExpenseSimpleList
    RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList.Clear()

    'TaxExpense_FEIEList
    RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList.Clear()

    'TaxExpense_NonUSExpenseSimpleList
    RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList.Clear()

    'TaxExpense_NonUSList
    RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList.Clear()

    'TaxExpense_USExpenseSimpleList
    RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList.Clear()

    'TaxExpense_USList
    RENNONOR.DataLayer.TaxExpense_USList.CacheItemList.Clear()

    'TaxFBAR
    RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear()

    'TaxFBAR_CodeGen
    RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear()

    'TaxFBAR_List
    RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear()

    'TaxFBAR_SimpleList
    RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear()

    'TaxHousehold
    RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear()

    'TaxHousehold_CodeGen
    RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear()

    'TaxHousehold_List
    RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear()

    'TaxHousehold_SimpleList
    RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear()

    'TaxInterest
    RENNONOR.DataLayer.TaxInterest.CacheItemList.Clear()

    'TaxInterest_CodeGen
    RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList.Clear()

    'TaxInterest_NonUSList
    RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList.Clear()

    'TaxInterest_NonUSSimpleList
    RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList.Clear()

    'TaxInterest_USList
    RENNONOR.DataLayer.TaxInterest_USList.CacheItemList.Clear()

    'TaxInterest_USSimpleList
    RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList.Clear()

    'TaxIRAContribution
    RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear()

    'TaxIRAContribution_CodeGen
    RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear()

    'TaxIRAContribution_List
    RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear()

    'TaxIRAContribution_SimpleList
    RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear()

    'TaxPayment
    RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear()

    'TaxPayment_IRSList
    RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear()

    'TaxPayment_IRSSimpleList
    RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear()

    'TaxPayment_NonUSList
    RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear()

    'TaxPayment_NonUSSimpleList
    RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear()

    'TaxPayment_USEstimateCodeGen
    RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear()

    'TaxPayment_USExtensionCodeGen
    RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear()

    'TaxPayment_USStateList
    RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear()

    'TaxPayment_USStatePriorYearBalanceCodeGen
    RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear()

    'TaxPayment_USStateRefundCodeGen
    RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear()

    'TaxPayment_USStateSimpleList
    RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear()

    'TaxProperty
    RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()

    'TaxProperty_CodeGen
    RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()

    'TaxProperty_GridList
    RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()

    'TaxProperty_SimpleList
    RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()

    'TaxPropertyExpense
    RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear()

    'TaxPropertyExpense_CodeGen
    RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear()

    'TaxPropertyExpense_FullList
    RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()

    'TaxPropertyExpense_List
    RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear()

    'TaxReturn
    RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()

    'TaxReturn_AdvanceChildTaxCredit
    RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear()

    'TaxReturn_AlimonyPaid
    RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear()

    'TaxReturn_AlimonyReceived
    RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear()

    'TaxReturn_BankAccount
    RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList.Clear()

    'TaxReturn_BFR
    RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList.Clear()

    'TaxReturn_CapitalGainProperty
    RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear()

    'TaxReturn_CapitalGainPropertyImprovement
    RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear()

    'TaxReturn_CapitalGainPropertyRentalPeriod
    RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear()

    'TaxReturn_Client (63.07)
    RENNONOR.DataLayer.TaxReturn_Client.CacheItemList.Clear()

    'TaxReturn_CorrespondenceAddress
    RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear()

    'TaxReturn_DataSubmissionReport
    RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()

    'TaxReturn_DataSubmissionReportRequired (63.07)
    RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()

    'TaxReturn_DateLeftUS
    RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList.Clear()

    'TaxReturn_Dependent
    RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList.Clear()

    'TaxReturn_DependentExpense
    RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear()

    'TaxReturn_EducationExpense
    RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList.Clear()

    'TaxReturn_Expenses
    RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear()

    'TaxReturn_FATCAAsset
    RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList.Clear()

    'TaxReturn_FBAR (marked for readyToSendToCCH checkbox)
    RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList.Clear()

    'TaxReturn_FBARAsset
    RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear()

    'TaxReturn_FEIE
    RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList.Clear()

    'TaxReturn_FEIEExpense
    RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear()

    'TaxReturn_FrontloadChecklistReport (63.07)
    RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()

    'TaxReturn_Gift (marked for readyToSendToCCH checkbox)
    RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear()

    'TaxReturn_Health
    RENNONOR.DataLayer.TaxReturn_Health.CacheItemList.Clear()

    'TaxReturn_HomeHistory (63.07)
    RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList.Clear()

    'TaxReturn_Household
    RENNONOR.DataLayer.TaxReturn_Household.CacheItemList.Clear()

    'TaxReturn_HSAContribution
    RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList.Clear()

    'TaxReturn_HSADistribution
    RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList.Clear()

    'TaxReturn_IPPIN
    RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList.Clear()

    'TaxReturn_IRAAccount
    RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear()

    'TaxReturn_IRSConsent1
    RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()

    'TaxReturn_IRSConsent2
    RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()

    'TaxReturn_IRSStimulusPayment
    RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear()

    'TaxReturn_ISA
    RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear()

    'TaxReturn_IsConfirmNotification
    RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear()

    'TaxReturn_IsConsentEmailRequired
    RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear()

    'TaxReturn_LastTaxFileYear
    RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear()

    'TaxReturn_LifeInsurance
    RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear()

    'TaxReturn_List
    RENNONOR.DataLayer.TaxReturn_List.CacheItemList.Clear()

    'TaxReturn_MaritalStatus
    RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear()

    'TaxReturn_Nationality
    RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList.Clear()

    'TaxReturn_NonUSCapitalGainNonProperty
    RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear()

    'TaxReturn_NonUSCompany
    RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear()

    'TaxReturn_NonUSDividend
    RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear()

    'TaxReturn_NonUSEmployerPension
    RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList.Clear()

    'TaxReturn_NonUSEmployment
    RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear()

    'TaxReturn_NonUSEmploymentIncome
    RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear()

    'TaxReturn_NonUSEmploymentStockOption
    RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear()

    'TaxReturn_NonUSFund
    RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList.Clear()

    'TaxReturn_NonUSInterest
    RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList.Clear()

    'TaxReturn_NonUSPartnership
    RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList.Clear()

    'TaxReturn_NonUSPrivatePension
    RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList.Clear()

    'TaxReturn_NonUSSelfEmployment
    RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList.Clear()

    'TaxReturn_NonUSSelfEmploymentExpense
    RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear()

    'TaxReturn_NonUSSelfEmploymentVehicle
    RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear()

    'TaxReturn_NonUSTaxPaid
    RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear()

    'TaxReturn_NonUSTrust
    RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList.Clear()

    'TaxReturn_NonUSUnemploymentBenefit
    RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList.Clear()

    'TaxReturn_OtherInfo
    RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList.Clear()

    'TaxReturn_PFIC
    RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList.Clear()

    'TaxReturn_PFICSale
    RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList.Clear()

    'TaxReturn_PropertyExpense
    RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear()

    'TaxReturn_PropertyImprovement
    RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear()

    'TaxReturn_PropertyIncome
    RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear()

    'TaxReturn_QualifiedHealthPlan
    RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear()

    'TaxReturn_QuestionScreenCount
    RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()

    'TaxReturn_ReadyToSendToCCH (63.07)
    RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()

    'TaxReturn_ResidentialAddress
    RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear()

    'TaxReturn_Search
    RENNONOR.DataLayer.TaxReturn_Search.CacheItemList.Clear()

    'TaxReturn_Simple (Reminders)
    RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear()

    'TaxReturn_SIPP
    RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList.Clear()

    'TaxReturn_Start
    RENNONOR.DataLayer.TaxReturn_Start.CacheItemList.Clear()

    'TaxReturn_StateFiling
    RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear()

    'TaxReturn_StateFilingIdentity
    RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear()

    'TaxReturn_TermsConsent
    RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()

    'TaxReturn_USCapitalGainNonProperty
    RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList.Clear()

    'TaxReturn_USCharityContribution
    RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList.Clear()

    'TaxReturn_USDividend
    RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList.Clear()

    'TaxReturn_USEmploymentIncome
    RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList.Clear()

    'TaxReturn_USEmploymentStockOption
    RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList.Clear()

    'TaxReturn_USGovtPayment
    RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList.Clear()

    'TaxReturn_USInterest
    RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList.Clear()

    'TaxReturn_USPartnership
    RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList.Clear()

    'TaxReturn_USProperty
    RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList.Clear()

    'TaxReturn_USRetirement
    RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList.Clear()

    'TaxReturn_USSelfEmployment
    RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList.Clear()

    'TaxReturn_USSelfEmploymentExpense
    RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear()

    'TaxReturn_USSelfEmploymentVehicle
    RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear()

    'TaxReturn_USStudentLoan
    RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList.Clear()

    'TaxReturn_USTaxPaid
    RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList.Clear()

    'TaxReturn_USTravel (used for sorting)
    RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList.Clear()

    'TaxReturn_USUnemploymentBenefit
    RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList.Clear()

    'TaxReturn_VirtualCurrency
    RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear()

    'TaxReturn_WebList
    RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear()

    'TaxSelfEmployment
    RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()

    'TaxSelfEmployment_CodeGen
    RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()

    'TaxSelfEmployment_NonUSList
    RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()

    'TaxSelfEmployment_NonUSSimpleList
    RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()

    'TaxSelfEmployment_USList
    RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()

    'TaxSelfEmployment_USSimpleList
    RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()

    'TaxSelfEmploymentExpense
    RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList.Clear()

    'TaxSelfEmploymentExpense_NonUSList
    RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList.Clear()

    'TaxSelfEmploymentExpense_NonUSSimpleList
    RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList.Clear()

    'TaxSelfEmploymentExpense_OtherCodeGen
    RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList.Clear()

    'TaxSelfEmploymentExpense_USList
    RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList.Clear()

    'TaxSelfEmploymentExpense_USSimpleList
    RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList.Clear()

    'TaxSelfEmploymentVehicle
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear()

    'TaxSelfEmploymentVehicle_CodeGen
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear()

    'TaxSelfEmploymentVehicle_NonUSList
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear()

    'TaxSelfEmploymentVehicle_NonUSSimpleList
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear()

    'TaxSelfEmploymentVehicle_USList
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear()

    'TaxSelfEmploymentVehicle_USSimpleList
    RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear()

    'TaxStateFiling
    RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear()

    'TaxStateFiling_List
    RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear()

    'TaxStateFiling_SimpleList
    RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear()

    'TaxUnemploymentBenefit
    RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear()

    'TaxUnemploymentBenefit_List
    RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear()

    'TaxUnemploymentBenefit_SimpleList
    RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear()

    'TaxYear_AddTaxReturnList
    RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList.Clear()

    'TaxYear_CCHTaxReturnImport
    RENNONOR.DataLayer.TaxYear_CCHTaxReturnImport.CacheItemList.Clear()

    'Timesheet_List (affects observed hours after tax return confirm and affects last update date from tax return confirm)
    RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()

    'TopData_TaxReturn
    RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()

    'WorkflowAction_SimpleList
    RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheItemList.Clear()


    'DBUser
    RENNONOR.DataLayer.DBUser.CacheItemList.Clear()

    'DBUser_DALSecurity
    RENNONOR.DataLayer.DBUser_DALSecurity.CacheItemList.Clear()

    'DBUser_IsAllPasswordResetEmailPending
    RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()

    'DBUser_IsTwoFactorAuthenticatorEmailPending
    RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()

    'DBUser_IsVerifyEmailPending
    RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()

    'DBUser_List
    RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()

    'DBUser_Options
    RENNONOR.DataLayer.DBUser_Options.CacheItemList.Clear()

    'DBUser_SQLServerList
    RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()

    'Permissions
    RENNONOR.DataLayer.Permissions.CacheItemList.Clear()

    'SQLAccess
    RENNONOR.DataLayer.SQLAccess.CacheItemList.Clear()

    'SQLUser_Invalid
    RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()

    'SQLUser_Missing
    RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()

    'Config
    RENNONOR.DataLayer.Config.CacheItemList.Clear()

    'Config_UpdateScript
    RENNONOR.DataLayer.Config_UpdateScript.CacheItemList.Clear()

    'DBSchedule
    RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()

    'DBScheduleJob
    RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()

    'DBScheduler_List
    RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()

    'ErrorLog_SQLTimeoutAlertText
    RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()

    'ErrorLog_SQLTimeoutList
    RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()

    'WebsiteAction
    RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()


  End Sub
End Class
End Namespace
