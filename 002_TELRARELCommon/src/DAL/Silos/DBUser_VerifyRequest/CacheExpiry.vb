Imports TELRAREL.Common.DAL.Silos.CalendarYear
Imports TELRAREL.Common.DAL.Silos.CCHClientExportLog
Imports TELRAREL.Common.DAL.Silos.CCHClientExportLog_EmailNotificationList
Imports TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog
Imports TELRAREL.Common.DAL.Silos.CCHTaxReturnExportLog_EmailNotificationList
Imports TELRAREL.Common.DAL.Silos.ChangeLog
Imports TELRAREL.Common.DAL.Silos.ChangeLog_List
Imports TELRAREL.Common.DAL.Silos.ChangeLog_ReportList
Imports TELRAREL.Common.DAL.Silos.Client
Imports TELRAREL.Common.DAL.Silos.Client_CCHExport
Imports TELRAREL.Common.DAL.Silos.Client_List
Imports TELRAREL.Common.DAL.Silos.Client_ProjectEfficienyList
Imports TELRAREL.Common.DAL.Silos.Client_ReadyToSendToCCH
Imports TELRAREL.Common.DAL.Silos.Client_Search
Imports TELRAREL.Common.DAL.Silos.Client_TaxReturnReminderList
Imports TELRAREL.Common.DAL.Silos.Client_TeamMemberList
Imports TELRAREL.Common.DAL.Silos.ClientExtensionType
Imports TELRAREL.Common.DAL.Silos.ClientExtensionType_ByProjectID
Imports TELRAREL.Common.DAL.Silos.ClientExtensionType_List
Imports TELRAREL.Common.DAL.Silos.ClientPrice
Imports TELRAREL.Common.DAL.Silos.ClientPrice_List
Imports TELRAREL.Common.DAL.Silos.ClientPrice_PrevYear
Imports TELRAREL.Common.DAL.Silos.CurrencySeries
Imports TELRAREL.Common.DAL.Silos.DBUser_Internal
Imports TELRAREL.Common.DAL.Silos.DBUser_Search
Imports TELRAREL.Common.DAL.Silos.DBUser_SimpleList
Imports TELRAREL.Common.DAL.Silos.DBUser_TeamMemberList
Imports TELRAREL.Common.DAL.Silos.DBUser_TeamRole
Imports TELRAREL.Common.DAL.Silos.DBUser_WebEmailVerify
Imports TELRAREL.Common.DAL.Silos.EngagementLetter
Imports TELRAREL.Common.DAL.Silos.EngagementLetter_IsTermsEmailRequired
Imports TELRAREL.Common.DAL.Silos.EngagementLetter_List
Imports TELRAREL.Common.DAL.Silos.EngagementLetter_SimpleList
Imports TELRAREL.Common.DAL.Silos.EventLog_CCHClientExport
Imports TELRAREL.Common.DAL.Silos.EventLog_CCHTaxReturnExport
Imports TELRAREL.Common.DAL.Silos.EventLog_CCHTaxReturnImport
Imports TELRAREL.Common.DAL.Silos.ExchangeRate
Imports TELRAREL.Common.DAL.Silos.ExchangeRateDate
Imports TELRAREL.Common.DAL.Silos.ExchangeRateSource
Imports TELRAREL.Common.DAL.Silos.FileRef
Imports TELRAREL.Common.DAL.Silos.FileRef_OrphanList
Imports TELRAREL.Common.DAL.Silos.HelpText_All
Imports TELRAREL.Common.DAL.Silos.LegacyProject
Imports TELRAREL.Common.DAL.Silos.LegacyProject_List
Imports TELRAREL.Common.DAL.Silos.Project
Imports TELRAREL.Common.DAL.Silos.Project_AtRiskList
Imports TELRAREL.Common.DAL.Silos.Project_ChildList
Imports TELRAREL.Common.DAL.Silos.Project_CurrentSimpleList
Imports TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceByProjectComplexitySummaryList
Imports TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceList
Imports TELRAREL.Common.DAL.Silos.Project_DIHKPIPerformanceSummaryList
Imports TELRAREL.Common.DAL.Silos.Project_DIRKPIPerformanceByTeamMemberList
Imports TELRAREL.Common.DAL.Silos.Project_DIRKPIPerformanceByTeamMemberSummaryList
Imports TELRAREL.Common.DAL.Silos.Project_DIRKPIPerformanceList
Imports TELRAREL.Common.DAL.Silos.Project_DIRKPIPerformanceSummaryList
Imports TELRAREL.Common.DAL.Silos.Project_FileholderList
Imports TELRAREL.Common.DAL.Silos.Project_List
Imports TELRAREL.Common.DAL.Silos.Project_PipelinePerformanceByTeamRoleList
Imports TELRAREL.Common.DAL.Silos.Project_PipelinePerformanceList
Imports TELRAREL.Common.DAL.Silos.Project_RelatedList
Imports TELRAREL.Common.DAL.Silos.Project_SimpleList
Imports TELRAREL.Common.DAL.Silos.ProjectAction
Imports TELRAREL.Common.DAL.Silos.ProjectAction_List
Imports TELRAREL.Common.DAL.Silos.ProjectEfficiency
Imports TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByClientList
Imports TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByProjectList
Imports TELRAREL.Common.DAL.Silos.ProjectEfficiency_ByTeamMemberList
Imports TELRAREL.Common.DAL.Silos.ProjectEfficiency_List
Imports TELRAREL.Common.DAL.Silos.ProjectEfficiency_TeamMemberPerformanceList
Imports TELRAREL.Common.DAL.Silos.ProjectQuality
Imports TELRAREL.Common.DAL.Silos.ProjectQuality_ByAssessorList
Imports TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberList
Imports TELRAREL.Common.DAL.Silos.ProjectQuality_ByTeamMemberRoleList
Imports TELRAREL.Common.DAL.Silos.ProjectQuality_Count
Imports TELRAREL.Common.DAL.Silos.ProjectQuality_List
Imports TELRAREL.Common.DAL.Silos.ProjectQuality_ReportList
Imports TELRAREL.Common.DAL.Silos.ProjectQuality_ToDoList
Imports TELRAREL.Common.DAL.Silos.TaxAlimony
Imports TELRAREL.Common.DAL.Silos.TaxAlimony_CodeGen
Imports TELRAREL.Common.DAL.Silos.TaxAlimony_PaidList
Imports TELRAREL.Common.DAL.Silos.TaxAlimony_PaidSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxAlimony_ReceivedList
Imports TELRAREL.Common.DAL.Silos.TaxAlimony_ReceivedSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxCapitalGainProperty
Imports TELRAREL.Common.DAL.Silos.TaxCapitalGainProperty_CodeGen
Imports TELRAREL.Common.DAL.Silos.TaxCapitalGainProperty_List
Imports TELRAREL.Common.DAL.Silos.TaxCapitalGainProperty_SimpleList
Imports TELRAREL.Common.DAL.Silos.TaxDependent
Imports TELRAREL.Common.DAL.Silos.TaxDependent_CodeGen
Imports TELRAREL.Common.DAL.Silos.TaxDependent_List
Imports TELRAREL.Common.DAL.Silos.TaxDependent_SimpleList
Imports TELRAREL.Common.DAL.Silos.TaxDependentExpense
Imports TELRAREL.Common.DAL.Silos.TaxDependentExpense_CodeGen
Imports TELRAREL.Common.DAL.Silos.TaxDependentExpense_List
Imports TELRAREL.Common.DAL.Silos.TaxDependentExpense_SimpleList
Imports TELRAREL.Common.DAL.Silos.TaxDependentProvider
Imports TELRAREL.Common.DAL.Silos.TaxDependentProvider_CodeGen
Imports TELRAREL.Common.DAL.Silos.TaxDependentProvider_List
Imports TELRAREL.Common.DAL.Silos.TaxDependentProvider_SimpleList
Imports TELRAREL.Common.DAL.Silos.TaxDividend
Imports TELRAREL.Common.DAL.Silos.TaxDividend_CodeGen
Imports TELRAREL.Common.DAL.Silos.TaxDividend_NonUSList
Imports TELRAREL.Common.DAL.Silos.TaxDividend_NonUSSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxDividend_USList
Imports TELRAREL.Common.DAL.Silos.TaxDividend_USSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxEmployer
Imports TELRAREL.Common.DAL.Silos.TaxEmployer_CodeGen
Imports TELRAREL.Common.DAL.Silos.TaxEmployer_List
Imports TELRAREL.Common.DAL.Silos.TaxEmployer_SimpleList
Imports TELRAREL.Common.DAL.Silos.TaxEmployment
Imports TELRAREL.Common.DAL.Silos.TaxEmployment_CodeGen
Imports TELRAREL.Common.DAL.Silos.TaxEmployment_List
Imports TELRAREL.Common.DAL.Silos.TaxEmployment_SimpleList
Imports TELRAREL.Common.DAL.Silos.TaxExpense
Imports TELRAREL.Common.DAL.Silos.TaxExpense_FEIEExpenseSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxExpense_FEIEList
Imports TELRAREL.Common.DAL.Silos.TaxExpense_NonUSExpenseSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxExpense_NonUSList
Imports TELRAREL.Common.DAL.Silos.TaxExpense_USExpenseSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxExpense_USList
Imports TELRAREL.Common.DAL.Silos.TaxFBAR
Imports TELRAREL.Common.DAL.Silos.TaxFBAR_CodeGen
Imports TELRAREL.Common.DAL.Silos.TaxFBAR_List
Imports TELRAREL.Common.DAL.Silos.TaxFBAR_SimpleList
Imports TELRAREL.Common.DAL.Silos.TaxHousehold
Imports TELRAREL.Common.DAL.Silos.TaxHousehold_CodeGen
Imports TELRAREL.Common.DAL.Silos.TaxHousehold_List
Imports TELRAREL.Common.DAL.Silos.TaxHousehold_SimpleList
Imports TELRAREL.Common.DAL.Silos.TaxInterest
Imports TELRAREL.Common.DAL.Silos.TaxInterest_CodeGen
Imports TELRAREL.Common.DAL.Silos.TaxInterest_NonUSList
Imports TELRAREL.Common.DAL.Silos.TaxInterest_NonUSSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxInterest_USList
Imports TELRAREL.Common.DAL.Silos.TaxInterest_USSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxIRAContribution
Imports TELRAREL.Common.DAL.Silos.TaxIRAContribution_CodeGen
Imports TELRAREL.Common.DAL.Silos.TaxIRAContribution_List
Imports TELRAREL.Common.DAL.Silos.TaxIRAContribution_SimpleList
Imports TELRAREL.Common.DAL.Silos.TaxPayment
Imports TELRAREL.Common.DAL.Silos.TaxPayment_IRSList
Imports TELRAREL.Common.DAL.Silos.TaxPayment_IRSSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxPayment_NonUSList
Imports TELRAREL.Common.DAL.Silos.TaxPayment_NonUSSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxPayment_USEstimateCodeGen
Imports TELRAREL.Common.DAL.Silos.TaxPayment_USExtensionCodeGen
Imports TELRAREL.Common.DAL.Silos.TaxPayment_USStateList
Imports TELRAREL.Common.DAL.Silos.TaxPayment_USStatePriorYearBalanceCodeGen
Imports TELRAREL.Common.DAL.Silos.TaxPayment_USStateRefundCodeGen
Imports TELRAREL.Common.DAL.Silos.TaxPayment_USStateSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxProperty
Imports TELRAREL.Common.DAL.Silos.TaxProperty_CodeGen
Imports TELRAREL.Common.DAL.Silos.TaxProperty_GridList
Imports TELRAREL.Common.DAL.Silos.TaxProperty_SimpleList
Imports TELRAREL.Common.DAL.Silos.TaxPropertyExpense
Imports TELRAREL.Common.DAL.Silos.TaxPropertyExpense_CodeGen
Imports TELRAREL.Common.DAL.Silos.TaxPropertyExpense_FullList
Imports TELRAREL.Common.DAL.Silos.TaxPropertyExpense_List
Imports TELRAREL.Common.DAL.Silos.TaxReturn
Imports TELRAREL.Common.DAL.Silos.TaxReturn_AdvanceChildTaxCredit
Imports TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyPaid
Imports TELRAREL.Common.DAL.Silos.TaxReturn_AlimonyReceived
Imports TELRAREL.Common.DAL.Silos.TaxReturn_BankAccount
Imports TELRAREL.Common.DAL.Silos.TaxReturn_BFR
Imports TELRAREL.Common.DAL.Silos.TaxReturn_CapitalGainProperty
Imports TELRAREL.Common.DAL.Silos.TaxReturn_CapitalGainPropertyImprovement
Imports TELRAREL.Common.DAL.Silos.TaxReturn_CapitalGainPropertyRentalPeriod
Imports TELRAREL.Common.DAL.Silos.TaxReturn_Client
Imports TELRAREL.Common.DAL.Silos.TaxReturn_CorrespondenceAddress
Imports TELRAREL.Common.DAL.Silos.TaxReturn_DataSubmissionReport
Imports TELRAREL.Common.DAL.Silos.TaxReturn_DataSubmissionReportRequired
Imports TELRAREL.Common.DAL.Silos.TaxReturn_DateLeftUS
Imports TELRAREL.Common.DAL.Silos.TaxReturn_Dependent
Imports TELRAREL.Common.DAL.Silos.TaxReturn_DependentExpense
Imports TELRAREL.Common.DAL.Silos.TaxReturn_EducationExpense
Imports TELRAREL.Common.DAL.Silos.TaxReturn_Expenses
Imports TELRAREL.Common.DAL.Silos.TaxReturn_FATCAAsset
Imports TELRAREL.Common.DAL.Silos.TaxReturn_FBAR
Imports TELRAREL.Common.DAL.Silos.TaxReturn_FBARAsset
Imports TELRAREL.Common.DAL.Silos.TaxReturn_FEIE
Imports TELRAREL.Common.DAL.Silos.TaxReturn_FEIEExpense
Imports TELRAREL.Common.DAL.Silos.TaxReturn_FrontloadChecklistReport
Imports TELRAREL.Common.DAL.Silos.TaxReturn_Gift
Imports TELRAREL.Common.DAL.Silos.TaxReturn_Health
Imports TELRAREL.Common.DAL.Silos.TaxReturn_HomeHistory
Imports TELRAREL.Common.DAL.Silos.TaxReturn_Household
Imports TELRAREL.Common.DAL.Silos.TaxReturn_HSAContribution
Imports TELRAREL.Common.DAL.Silos.TaxReturn_HSADistribution
Imports TELRAREL.Common.DAL.Silos.TaxReturn_IPPIN
Imports TELRAREL.Common.DAL.Silos.TaxReturn_IRAAccount
Imports TELRAREL.Common.DAL.Silos.TaxReturn_IRSConsent1
Imports TELRAREL.Common.DAL.Silos.TaxReturn_IRSConsent2
Imports TELRAREL.Common.DAL.Silos.TaxReturn_IRSStimulusPayment
Imports TELRAREL.Common.DAL.Silos.TaxReturn_ISA
Imports TELRAREL.Common.DAL.Silos.TaxReturn_IsConfirmNotification
Imports TELRAREL.Common.DAL.Silos.TaxReturn_IsConsentEmailRequired
Imports TELRAREL.Common.DAL.Silos.TaxReturn_LastTaxFileYear
Imports TELRAREL.Common.DAL.Silos.TaxReturn_LifeInsurance
Imports TELRAREL.Common.DAL.Silos.TaxReturn_List
Imports TELRAREL.Common.DAL.Silos.TaxReturn_MaritalStatus
Imports TELRAREL.Common.DAL.Silos.TaxReturn_Nationality
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSCapitalGainNonProperty
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSCompany
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSDividend
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmployerPension
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmployment
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmploymentIncome
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSEmploymentStockOption
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSFund
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSInterest
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSPartnership
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSPrivatePension
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSSelfEmployment
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSSelfEmploymentExpense
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSSelfEmploymentVehicle
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSTaxPaid
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSTrust
Imports TELRAREL.Common.DAL.Silos.TaxReturn_NonUSUnemploymentBenefit
Imports TELRAREL.Common.DAL.Silos.TaxReturn_OtherInfo
Imports TELRAREL.Common.DAL.Silos.TaxReturn_PFIC
Imports TELRAREL.Common.DAL.Silos.TaxReturn_PFICSale
Imports TELRAREL.Common.DAL.Silos.TaxReturn_ProformaPendingList
Imports TELRAREL.Common.DAL.Silos.TaxReturn_PropertyExpense
Imports TELRAREL.Common.DAL.Silos.TaxReturn_PropertyImprovement
Imports TELRAREL.Common.DAL.Silos.TaxReturn_PropertyIncome
Imports TELRAREL.Common.DAL.Silos.TaxReturn_QualifiedHealthPlan
Imports TELRAREL.Common.DAL.Silos.TaxReturn_QuestionScreenCount
Imports TELRAREL.Common.DAL.Silos.TaxReturn_ReadyToSendToCCH
Imports TELRAREL.Common.DAL.Silos.TaxReturn_ResidentialAddress
Imports TELRAREL.Common.DAL.Silos.TaxReturn_Search
Imports TELRAREL.Common.DAL.Silos.TaxReturn_Simple
Imports TELRAREL.Common.DAL.Silos.TaxReturn_SIPP
Imports TELRAREL.Common.DAL.Silos.TaxReturn_Start
Imports TELRAREL.Common.DAL.Silos.TaxReturn_StateFiling
Imports TELRAREL.Common.DAL.Silos.TaxReturn_StateFilingIdentity
Imports TELRAREL.Common.DAL.Silos.TaxReturn_TermsConsent
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USCapitalGainNonProperty
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USCharityContribution
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USDividend
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USEmploymentIncome
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USEmploymentStockOption
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USGovtPayment
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USInterest
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USPartnership
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USProperty
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USRetirement
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USSelfEmployment
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USSelfEmploymentExpense
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USSelfEmploymentVehicle
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USStudentLoan
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USTaxPaid
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USTravel
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USUnemploymentBenefit
Imports TELRAREL.Common.DAL.Silos.TaxReturn_VirtualCurrency
Imports TELRAREL.Common.DAL.Silos.TaxReturn_WebList
Imports TELRAREL.Common.DAL.Silos.TaxReturnFile
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmployment
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmployment_CodeGen
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmployment_NonUSList
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmployment_NonUSSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmployment_USList
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmployment_USSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_NonUSList
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_NonUSSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_OtherCodeGen
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_USList
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmploymentExpense_USSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_CodeGen
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_NonUSList
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_NonUSSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_USList
Imports TELRAREL.Common.DAL.Silos.TaxSelfEmploymentVehicle_USSimpleList
Imports TELRAREL.Common.DAL.Silos.TaxStateFiling
Imports TELRAREL.Common.DAL.Silos.TaxStateFiling_List
Imports TELRAREL.Common.DAL.Silos.TaxStateFiling_SimpleList
Imports TELRAREL.Common.DAL.Silos.TaxUnemploymentBenefit
Imports TELRAREL.Common.DAL.Silos.TaxUnemploymentBenefit_List
Imports TELRAREL.Common.DAL.Silos.TaxUnemploymentBenefit_SimpleList
Imports TELRAREL.Common.DAL.Silos.TaxYear_AddTaxReturnList
Imports TELRAREL.Common.DAL.Silos.TaxYear_CCHTaxReturnImport
Imports TELRAREL.Common.DAL.Silos.TeamLeave
Imports TELRAREL.Common.DAL.Silos.TeamLeave_List
Imports TELRAREL.Common.DAL.Silos.TeamLeaveAllowance
Imports TELRAREL.Common.DAL.Silos.TemplateFile
Imports TELRAREL.Common.DAL.Silos.Timesheet
Imports TELRAREL.Common.DAL.Silos.Timesheet_List
Imports TELRAREL.Common.DAL.Silos.TimesheetKPI_List
Imports TELRAREL.Common.DAL.Silos.TimesheetKPI_SummaryList
Imports TELRAREL.Common.DAL.Silos.TopData_TaxReturn
Imports TELRAREL.Common.DAL.Silos.WorkflowAction_SimpleList
Imports TELRAREL.Common.DAL.Silos.DBUser
Imports TELRAREL.Common.DAL.Silos.DBUser_DALSecurity
Imports TELRAREL.Common.DAL.Silos.DBUser_IsAllPasswordResetEmailPending
Imports TELRAREL.Common.DAL.Silos.DBUser_IsTwoFactorAuthenticatorEmailPending
Imports TELRAREL.Common.DAL.Silos.DBUser_IsVerifyEmailPending
Imports TELRAREL.Common.DAL.Silos.DBUser_List
Imports TELRAREL.Common.DAL.Silos.DBUser_Options
Imports TELRAREL.Common.DAL.Silos.DBUser_SQLServerList
Imports TELRAREL.Common.DAL.Silos.DBUserPermission
Imports TELRAREL.Common.DAL.Silos.DBUserRoleSecurity
Imports TELRAREL.Common.DAL.Silos.DBUserRoleSecurity_List
Imports TELRAREL.Common.DAL.Silos.Permissions
Imports TELRAREL.Common.DAL.Silos.Permissions_Web
Imports TELRAREL.Common.DAL.Silos.RowSecurity
Imports TELRAREL.Common.DAL.Silos.SQLAccess
Imports TELRAREL.Common.DAL.Silos.SQLUser_Invalid
Imports TELRAREL.Common.DAL.Silos.SQLUser_Missing
Imports TELRAREL.Common.DAL.Silos.Config
Imports TELRAREL.Common.DAL.Silos.Config_UpdateScript
Imports TELRAREL.Common.DAL.Silos.DBSchedule
Imports TELRAREL.Common.DAL.Silos.DBScheduleJob
Imports TELRAREL.Common.DAL.Silos.DBScheduler_List
Imports TELRAREL.Common.DAL.Silos.ErrorLog_SQLTimeoutAlertText
Imports TELRAREL.Common.DAL.Silos.ErrorLog_SQLTimeoutList
Imports TELRAREL.Common.DAL.Silos.WebsiteAction
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers.Extensions

Namespace DAL.Silos.DBUser_VerifyRequest
	''' <summary>
	''' Holds one shared routine that empties the cached lists of the data-layer silos in one pass.
	''' It only empties what is named in the routine. A silo whose CacheItemList is not listed here
	''' keeps its cached entries after the routine runs, so each new cached silo has to get its own
	''' call here.
	''' </summary>
	Public Class CacheExpiry

		''' <summary>Clears cache created by processes</summary>
		Public Shared Sub ExpireProcessRelatedCache()
			' The calls run one after another with no error handling, so an exception from any
			' Clear ends the routine at that point. Every list named after the failing call keeps
			' its cached entries, and the menu-count flag below is only set if the sequence gets
			' past that line.
			Clear(RENNONOR.DataLayer.CalendarYear.CacheItemList)
			' The export-log silo and its e-mail notification variant each have their own line.
			' Passing one of them to Clear does nothing to the other, so a log read and a
			' notification-list read are only both refreshed when both calls run.
			Clear(RENNONOR.DataLayer.CCHClientExportLog.CacheItemList)
			Clear(RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList)
			Clear(RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList)
			Clear(RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList)
			' The change-log silo, its List and its ReportList are passed to Clear in three
			' adjacent calls. If the second call throws, the single-record list is emptied, while
			' the plain list and the report list keep what they held.
			Clear(RENNONOR.DataLayer.ChangeLog.CacheItemList)
			Clear(RENNONOR.DataLayer.ChangeLog_List.CacheItemList)
			Clear(RENNONOR.DataLayer.ChangeLog_ReportList.CacheItemList)
			' The Client block runs from the single Client silo through its export, search,
			' reminder and team-member variants. These eight calls all come before the menu-count
			' flag, so a failure among them leaves the flag unchanged.
			Clear(RENNONOR.DataLayer.Client.CacheItemList)
			Clear(RENNONOR.DataLayer.Client_CCHExport.CacheItemList)
			Clear(RENNONOR.DataLayer.Client_List.CacheItemList)
			' Client_ProjectEfficienyList is cleared here with the other Client lists, not with
			' the ProjectEfficiency lists further down. Someone searching that block for every
			' efficiency list will not find this one.
			Clear(RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList)
			' The client ready-to-send list is cleared here, while the tax-return list with the
			' same suffix comes much later in the per-return block. If any call between the two
			' throws, this list is already empty and the tax-return one still holds its entries.
			Clear(RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList)
			Clear(RENNONOR.DataLayer.Client_Search.CacheItemList)
			Clear(RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList)
			Clear(RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList)
			' The extension-type silo, its by-project lookup and its List are three separate
			' lists, each with its own call. A new lookup added to this silo would need a fourth
			' line here.
			Clear(RENNONOR.DataLayer.ClientExtensionType.CacheItemList)
			Clear(RENNONOR.DataLayer.ClientExtensionType_ByProjectID.CacheItemList)
			Clear(RENNONOR.DataLayer.ClientExtensionType_List.CacheItemList)
			' The previous-year price list is cleared in the same pass as the current price lists.
			' After the routine completes, reads of current and prior-year prices both start from
			' an emptied list.
			Clear(RENNONOR.DataLayer.ClientPrice.CacheItemList)
			Clear(RENNONOR.DataLayer.ClientPrice_List.CacheItemList)
			Clear(RENNONOR.DataLayer.ClientPrice_PrevYear.CacheItemList)
			' The currency-series list sits apart from the exchange-rate lists, which follow after
			' the engagement-letter and event-log calls. A throw between the two places leaves
			' currency series emptied but exchange rates still cached.
			Clear(RENNONOR.DataLayer.CurrencySeries.CacheItemList)
			' These DBUser_ lists are a different set from the DBUser lists near the end of the
			' routine. Trace a throw in the Project block: DBUser_Search has been emptied by then,
			' but DBUser_List has not, because it comes after every data list.
			Clear(RENNONOR.DataLayer.DBUser_Internal.CacheItemList)
			Clear(RENNONOR.DataLayer.DBUser_Search.CacheItemList)
			Clear(RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.DBUser_TeamMemberList.CacheItemList)
			Clear(RENNONOR.DataLayer.DBUser_TeamRole.CacheItemList)
			Clear(RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList)
			' The engagement-letter silo and its three variants are cleared together. The
			' IsTermsEmailRequired list is handled exactly like the others here, with no separate
			' condition around it.
			Clear(RENNONOR.DataLayer.EngagementLetter.CacheItemList)
			Clear(RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList)
			Clear(RENNONOR.DataLayer.EngagementLetter_List.CacheItemList)
			Clear(RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList)
			' The three CCH event-log lists come after the engagement-letter lists in name order,
			' not next to the export-log lists at the top. Nothing links the two groups in this
			' routine, so they can be refreshed at different points if a call throws between them.
			Clear(RENNONOR.DataLayer.EventLog_CCHClientExport.CacheItemList)
			Clear(RENNONOR.DataLayer.EventLog_CCHTaxReturnExport.CacheItemList)
			Clear(RENNONOR.DataLayer.EventLog_CCHTaxReturnImport.CacheItemList)
			' The exchange-rate silo, its date list and its source list are three adjacent calls.
			' Keeping them adjacent means a failure can split them only at one of two call
			' boundaries.
			Clear(RENNONOR.DataLayer.ExchangeRate.CacheItemList)
			Clear(RENNONOR.DataLayer.ExchangeRateDate.CacheItemList)
			Clear(RENNONOR.DataLayer.ExchangeRateSource.CacheItemList)
			' The orphan list is a separate list from the main file-reference list, so clearing
			' one leaves the other as it was, and both lines are needed.
			Clear(RENNONOR.DataLayer.FileRef.CacheItemList)
			Clear(RENNONOR.DataLayer.FileRef_OrphanList.CacheItemList)
			' The help-text list is a single entry with no variants.
			Clear(RENNONOR.DataLayer.HelpText_All.CacheItemList)
			' The legacy-project pair is separate from the Project block that follows. A new
			' legacy-project list belongs here, not among the Project_ lists.
			Clear(RENNONOR.DataLayer.LegacyProject.CacheItemList)
			Clear(RENNONOR.DataLayer.LegacyProject_List.CacheItemList)
			' The Project block runs from the single Project silo to Project_SimpleList, which
			' makes 17 calls in all. Every one of them comes before the menu-count flag is set.
			Clear(RENNONOR.DataLayer.Project.CacheItemList)
			Clear(RENNONOR.DataLayer.Project_AtRiskList.CacheItemList)
			Clear(RENNONOR.DataLayer.Project_ChildList.CacheItemList)
			Clear(RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList)
			' The KPI performance lists come in detail and summary forms, three for one prefix and
			' four for the other. Each detail list and its summary are adjacent, so they can only
			' be split by a throw in the call between them.
			Clear(RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList)
			Clear(RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList)
			Clear(RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList)
			Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList)
			Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList)
			Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList)
			Clear(RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList)
			' The fileholder, list, pipeline, related and simple-list variants finish the Project
			' block. Both pipeline lists, the overall one and the by-team-role one, are cleared
			' together.
			Clear(RENNONOR.DataLayer.Project_FileholderList.CacheItemList)
			Clear(RENNONOR.DataLayer.Project_List.CacheItemList)
			Clear(RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
			Clear(RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList)
			Clear(RENNONOR.DataLayer.Project_RelatedList.CacheItemList)
			Clear(RENNONOR.DataLayer.Project_SimpleList.CacheItemList)
			' The project-action silo and its List are a pair. This routine does nothing else to
			' them beyond these two calls.
			Clear(RENNONOR.DataLayer.ProjectAction.CacheItemList)
			Clear(RENNONOR.DataLayer.ProjectAction_List.CacheItemList)
			' The ProjectEfficiency block has six lists: the single silo plus the by-client,
			' by-project, by-team-member, plain and team-member-performance variants. The
			' by-client list here is a different name from the Client_ efficiency list cleared
			' earlier.
			Clear(RENNONOR.DataLayer.ProjectEfficiency.CacheItemList)
			Clear(RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
			Clear(RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
			Clear(RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
			Clear(RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList)
			Clear(RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)
			' The ProjectQuality lists straddle the flag. The single silo, by-assessor,
			' by-team-member, by-role and count lists come before it, while the plain list, report
			' list and to-do list come after it.
			Clear(RENNONOR.DataLayer.ProjectQuality.CacheItemList)
			Clear(RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
			Clear(RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
			Clear(RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
			' This is the last call before the flag. Counting the calendar-year call, 74 calls
			' precede the flag and 242 follow it. So when the flag reads True, the 74 earlier
			' lists have all been passed to Clear, but the later ones may not have been.
			Clear(RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList)
			' The flag is set in the middle of the clearing sequence, right after the
			' ProjectQuality_Count list, and not at the end. The routine never reads the flag
			' itself, so its position only matters when a call throws. If a Clear above this line
			' fails, the flag stays unchanged. If a Clear below it fails, the flag is already True
			' even though some lists are still filled.
			RENNONOR.IsRefreshMenuCount = True
			' From here on, the ProjectQuality lists and the tax-data lists continue the same
			' pass. Apart from the flag above, nothing in this routine depends on the order of the
			' calls, so a new silo can go into whichever block matches its name.
			Clear(RENNONOR.DataLayer.ProjectQuality_List.CacheItemList)
			' Worked case: if the report-list call throws, the count list above is empty and the
			' flag is already True. The report and to-do lists still hold their entries, even
			' though the rest of the ProjectQuality group was handled.
			Clear(RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList)
			Clear(RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList)
			' Each tax category usually comes as a single-record silo plus its CodeGen, List and
			' SimpleList variants. All variants of a category are cleared together, so the detail
			' lists and simple lists of one category are not left at different ages.
			Clear(RENNONOR.DataLayer.TaxAlimony.CacheItemList)
			' The alimony lists split into paid and received, each with a List and a SimpleList,
			' plus a CodeGen list. That makes six calls for this category.
			Clear(RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList)
			' These capital-gain-property lists are separate from the
			' TaxReturn_CapitalGainProperty list in the per-return block. Both must be listed for
			' a read of either kind to start from an emptied list.
			Clear(RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList)
			' The dependent, dependent-expense and dependent-provider categories each have four
			' calls: the single silo, CodeGen, List and SimpleList. Twelve calls cover the three.
			Clear(RENNONOR.DataLayer.TaxDependent.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxDependent_CodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxDependent_List.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxDependent_SimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxDependentExpense.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxDependentProvider.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList)
			' Dividends split into US and non-US variants, each with a List and a SimpleList, plus
			' the single silo and CodeGen. That gives six calls, the same shape as the interest
			' lists further down.
			Clear(RENNONOR.DataLayer.TaxDividend.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxDividend_USList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList)
			' The employer and employment categories are distinct silos with four lists each.
			' Clearing one has no bearing on the other, so both blocks of four are needed.
			Clear(RENNONOR.DataLayer.TaxEmployer.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxEmployer_List.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxEmployment.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxEmployment_List.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList)
			' The expense category has no CodeGen list here. Instead it has seven calls: the
			' single silo plus FEIE, non-US and US variants, each as a List and an
			' ExpenseSimpleList.
			Clear(RENNONOR.DataLayer.TaxExpense.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxExpense_USList.CacheItemList)
			' The FBAR and household categories follow the four-list pattern of single silo,
			' CodeGen, List and SimpleList.
			Clear(RENNONOR.DataLayer.TaxFBAR.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxFBAR_List.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxHousehold.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxHousehold_List.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList)
			' The interest lists mirror the dividend lists: US and non-US, List and SimpleList,
			' plus the single silo and CodeGen.
			Clear(RENNONOR.DataLayer.TaxInterest.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxInterest_USList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList)
			' The IRA-contribution category is the last of the four-list categories before the
			' payment block.
			Clear(RENNONOR.DataLayer.TaxIRAContribution.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList)
			' The payment silos split into IRS, non-US and US-state variants, along with several
			' CodeGen silos. Each variant has its own CacheItemList, so clearing one of them
			' leaves the others as they were, and every variant needs its own line.
			Clear(RENNONOR.DataLayer.TaxPayment.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList)
			' The payment CodeGen lists sit in name order among the state lists rather than in a
			' group. Estimate and extension come before the state List, and prior-year balance and
			' refund come after it. Order has no effect here, so placement is only for finding
			' them.
			Clear(RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList)
			' The property category uses a GridList in place of a plain List, and the
			' property-expense category below has both a FullList and a List. Each of these names
			' is cleared on its own line.
			Clear(RENNONOR.DataLayer.TaxProperty.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList)
			' The per-return silos start here, one for each TaxReturn_ section. This is the
			' longest block, so a new section is the easiest call to forget. Any TaxReturn_ silo
			' that is not listed keeps its cached entries after the routine runs.
			Clear(RENNONOR.DataLayer.TaxReturn.CacheItemList)
			' The TaxReturn_ sections take 96 calls, starting here and ending with the web list.
			' The plain TaxReturn list and TaxReturnFile bracket them.
			Clear(RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList)
			' The paid and received alimony sections of a return are cleared here. The TaxAlimony
			' lists with the same split were cleared earlier in the same pass.
			Clear(RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList)
			' Capital-gain property on a return has three lists: the property itself, its
			' improvements and its rental periods. All three must be cleared for the section to be
			' refreshed as a whole.
			Clear(RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_Client.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList)
			' The data-submission report and its Required list are adjacent. A later read of
			' either starts from an emptied list only if both calls ran.
			Clear(RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList)
			' The FATCA asset, FBAR and FBAR-asset sections are three separate lists. The TaxFBAR
			' category lists cleared earlier are yet another set.
			Clear(RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_Health.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_Household.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList)
			' The two numbered IRS consent lists are distinct, each with its own call. A third
			' consent list would need its own line as well.
			Clear(RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList)
			' The return List sits in name order inside the section lists, not at the start of the
			' block. Its position here does not change anything.
			Clear(RENNONOR.DataLayer.TaxReturn_List.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList)
			' There are 17 non-US section lists and 17 US ones. The two sets are not mirror
			' images: the non-US side has company, fund and trust lists, and the US side has
			' charity, student-loan and travel lists. Neither set can be made from the other by
			' swapping the prefix.
			Clear(RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList)
			' The pro-forma pending list and the question-screen count list are cleared with the
			' section lists, the same as any other TaxReturn_ list.
			Clear(RENNONOR.DataLayer.TaxReturn_ProformaPendingList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_Search.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_Start.CacheItemList)
			' The return's state-filing and state-filing-identity lists are separate from the
			' TaxStateFiling lists cleared near the end of the tax block.
			Clear(RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList)
			' TaxReturnFile has no underscore, so it is not one of the TaxReturn_ sections, but it
			' is cleared right after them.
			Clear(RENNONOR.DataLayer.TaxReturnFile.CacheItemList)
			' The self-employment, self-employment-expense and vehicle categories each have six
			' lists, split into US and non-US List and SimpleList. The expense category carries an
			' OtherCodeGen list in place of a plain CodeGen.
			Clear(RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList)
			' The state-filing and unemployment-benefit categories have three lists each, with no
			' CodeGen list.
			Clear(RENNONOR.DataLayer.TaxStateFiling.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList)
			Clear(RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList)
			' The tax-year, team-leave, template, timesheet, top-data and workflow lists end the
			' data block. After this come the user and security lists.
			Clear(RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList)
			' The tax-year lists for adding returns and for the CCH import are two separate lists.
			Clear(RENNONOR.DataLayer.TaxYear_CCHTaxReturnImport.CacheItemList)
			' The team-leave lists and the leave-allowance list are separate calls. The allowance
			' list can be left filled if the TeamLeave_List call throws.
			Clear(RENNONOR.DataLayer.TeamLeave.CacheItemList)
			Clear(RENNONOR.DataLayer.TeamLeave_List.CacheItemList)
			Clear(RENNONOR.DataLayer.TeamLeaveAllowance.CacheItemList)
			Clear(RENNONOR.DataLayer.TemplateFile.CacheItemList)
			' Timesheet has four lists here: the single silo, its List, and the KPI List and
			' SummaryList. Each is passed on its own line.
			Clear(RENNONOR.DataLayer.Timesheet.CacheItemList)
			Clear(RENNONOR.DataLayer.Timesheet_List.CacheItemList)
			Clear(RENNONOR.DataLayer.TimesheetKPI_List.CacheItemList)
			Clear(RENNONOR.DataLayer.TimesheetKPI_SummaryList.CacheItemList)
			' The top-data list and the workflow-action simple list are the final data calls. Once
			' the workflow call returns, every data list named above has been passed to Clear.
			Clear(RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList)
			Clear(RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheItemList)
			' The user, role, permission, row-security and SQL-access lists are emptied in the
			' same pass as the data lists above. If the routine ends early, these lists are the
			' ones most likely to keep their cached entries, because they come after every data
			' list.
			Clear(RENNONOR.DataLayer.DBUser.CacheItemList)
			' The DBUser silo starts the user and security group. The three pending-email lists
			' that follow are each cleared separately.
			Clear(RENNONOR.DataLayer.DBUser_DALSecurity.CacheItemList)
			Clear(RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList)
			Clear(RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList)
			Clear(RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList)
			Clear(RENNONOR.DataLayer.DBUser_List.CacheItemList)
			Clear(RENNONOR.DataLayer.DBUser_Options.CacheItemList)
			' The SQL Server list, user permission list and role-security lists follow the DBUser
			' lists. The role-security silo and its List are two calls.
			Clear(RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList)
			Clear(RENNONOR.DataLayer.DBUserPermission.CacheItemList)
			Clear(RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList)
			Clear(RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList)
			' The permission list and its web variant are separate lists, so each needs its own
			' line.
			Clear(RENNONOR.DataLayer.Permissions.CacheItemList)
			Clear(RENNONOR.DataLayer.Permissions_Web.CacheItemList)
			' The row-security and SQL-access lists come next, followed by the two SQL-user lists
			' for invalid and missing users.
			Clear(RENNONOR.DataLayer.RowSecurity.CacheItemList)
			Clear(RENNONOR.DataLayer.SQLAccess.CacheItemList)
			Clear(RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList)
			Clear(RENNONOR.DataLayer.SQLUser_Missing.CacheItemList)
			' The configuration lists are cleared after the security lists. The update-script list
			' sits next to the main config list, so the two are emptied together.
			Clear(RENNONOR.DataLayer.Config.CacheItemList)
			' If a call in the security group throws, the config lists here stay filled, along
			' with the schedule, SQL-timeout and website-action lists.
			Clear(RENNONOR.DataLayer.Config_UpdateScript.CacheItemList)
			' The schedule and job lists are emptied here as well. After this routine, the next
			' read of the schedule data goes back to the silo rather than to the list emptied
			' here.
			Clear(RENNONOR.DataLayer.DBSchedule.CacheItemList)
			' The schedule job list and the scheduler list are the two remaining schedule calls.
			Clear(RENNONOR.DataLayer.DBScheduleJob.CacheItemList)
			Clear(RENNONOR.DataLayer.DBScheduler_List.CacheItemList)
			' The SQL-timeout error-log lists are part of this pass, so the timeout alert text and
			' the timeout list are emptied together.
			Clear(RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList)
			' The SQL-timeout list is the second of the two error-log calls. Only the
			' website-action call comes after it.
			Clear(RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList)
			' This is the last call in the sequence. Only once it returns have all the lists named
			' in this routine been passed to Clear.
			Clear(RENNONOR.DataLayer.WebsiteAction.CacheItemList)
		End Sub


	End Class
End Namespace
