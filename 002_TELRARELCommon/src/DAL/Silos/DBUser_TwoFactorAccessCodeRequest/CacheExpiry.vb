' Empties in-memory cache collections across the data layer in one pass: a single shared routine
' calls Clear on the CacheItemList of 250 DataLayer members, one after another, and sets
' IsRefreshMenuCount to True once along the way. Nothing is passed in or returned, so the only
' effects are those emptied collections and that flag. The calls run in the order written, with no
' Try block and no locking, so what ends up cleared depends on how far the sequence got. Families
' are grouped by name prefix, and each family's base entry is cleared alongside its list, search,
' summary and code-generation variants.
Option Explicit On
Option Strict On
Imports System.Data.Common
Imports Microsoft.Data.SqlClient
Imports RalnoRo
Imports TELRAREL.Common.DAL.Helpers.Extensions
Imports TELRAREL.Common.Helpers.RENNONOR
Imports TELRAREL.Common.Helpers.TELRAREL


Namespace DAL.Silos.DBUser_TwoFactorAccessCodeRequest
''' <summary>
''' Has no instance state, so callers reach its one member through the class name without creating
''' an object.
''' </summary>
Public Class CacheExpiry
	''' <summary>[GENERATED CODE CANNOT BE MANUALLY CHANGED]</summary>
	Public Shared Sub ExpireProcessRelatedCache()
		' The export-log and change-log caches come first, so they are cleared even if a later
		' call throws.
		DataLayer.CCHClientExportLog.CacheItemList.Clear()
		DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear()
		DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear()
		DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear()
		DataLayer.ChangeLog.CacheItemList.Clear()
		DataLayer.ChangeLog_List.CacheItemList.Clear()
		DataLayer.ChangeLog_ReportList.CacheItemList.Clear()

		' The Client family is cleared as a whole set: the base entry, its list and search caches,
		' and each derived view. A client-based variant left off this list would keep whatever it
		' held before the call, while its siblings start empty.
		DataLayer.Client.CacheItemList.Clear()
		DataLayer.Client_CCHExport.CacheItemList.Clear()
		DataLayer.Client_List.CacheItemList.Clear()
		DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear()
		DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear()
		DataLayer.Client_Search.CacheItemList.Clear()
		DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear()
		DataLayer.Client_TeamMemberList.CacheItemList.Clear()

		' The extension-type and price families below are each cleared together with their list
		' variants. This keeps a single-item cache and its matching list cache emptied by the same
		' call.
		DataLayer.ClientExtensionType.CacheItemList.Clear()
		DataLayer.ClientExtensionType_ByProjectID.CacheItemList.Clear()
		DataLayer.ClientExtensionType_List.CacheItemList.Clear()

		DataLayer.ClientPrice.CacheItemList.Clear()
		DataLayer.ClientPrice_List.CacheItemList.Clear()
		DataLayer.ClientPrice_PrevYear.CacheItemList.Clear()

		' Cleared alone here; the related ExchangeRate caches follow a few lines later in a
		' separate group.
		DataLayer.CurrencySeries.CacheItemList.Clear()

		' These DBUser variants are cleared here, but the base DBUser cache and its
		' security-related variants are not cleared until the final group. Between these two
		' points, both sets are briefly in different states.
		DataLayer.DBUser_Internal.CacheItemList.Clear()
		DataLayer.DBUser_Search.CacheItemList.Clear()
		DataLayer.DBUser_SimpleList.CacheItemList.Clear()
		DataLayer.DBUser_TeamMemberList.CacheItemList.Clear()
		DataLayer.DBUser_TeamRole.CacheItemList.Clear()
		DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear()

		' The engagement-letter family is cleared as one block, covering its base, flag, list and
		' simple-list caches.
		DataLayer.EngagementLetter.CacheItemList.Clear()
		DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear()
		DataLayer.EngagementLetter_List.CacheItemList.Clear()
		DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear()

		' Event-log caches for each export and import direction are cleared here, followed by the
		' three exchange-rate caches.
		DataLayer.EventLog_CCHClientExport.CacheItemList.Clear()
		DataLayer.EventLog_CCHTaxReturnExport.CacheItemList.Clear()
		DataLayer.EventLog_CCHTaxReturnImport.CacheItemList.Clear()
		DataLayer.ExchangeRate.CacheItemList.Clear()
		DataLayer.ExchangeRateDate.CacheItemList.Clear()
		DataLayer.ExchangeRateSource.CacheItemList.Clear()

		' File references and help text are single caches with no variants, so each is cleared
		' with one call.
		DataLayer.FileRef.CacheItemList.Clear()
		DataLayer.HelpText_All.CacheItemList.Clear()

		' Clears the legacy-project cache and its list.
		DataLayer.LegacyProject.CacheItemList.Clear()
		DataLayer.LegacyProject_List.CacheItemList.Clear()

		' The Project family has the most variants outside the tax families. That includes the KPI
		' and pipeline summary lists, so all seventeen project-derived caches are emptied
		' together.
		DataLayer.Project.CacheItemList.Clear()
		DataLayer.Project_AtRiskList.CacheItemList.Clear()
		DataLayer.Project_ChildList.CacheItemList.Clear()
		DataLayer.Project_CurrentSimpleList.CacheItemList.Clear()
		DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList.Clear()
		DataLayer.Project_DIHKPIPerformanceList.CacheItemList.Clear()
		DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList.Clear()
		DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear()
		DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear()
		DataLayer.Project_DIRKPIPerformanceList.CacheItemList.Clear()
		DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList.Clear()
		DataLayer.Project_FileholderList.CacheItemList.Clear()
		DataLayer.Project_List.CacheItemList.Clear()
		DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList.Clear()
		DataLayer.Project_PipelinePerformanceList.CacheItemList.Clear()
		DataLayer.Project_RelatedList.CacheItemList.Clear()
		DataLayer.Project_SimpleList.CacheItemList.Clear()

		' Project actions and project efficiency follow, each clearing its base entry plus every
		' grouped or per-member list.
		DataLayer.ProjectAction.CacheItemList.Clear()
		DataLayer.ProjectAction_List.CacheItemList.Clear()

		DataLayer.ProjectEfficiency.CacheItemList.Clear()
		DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear()
		DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear()
		DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear()
		DataLayer.ProjectEfficiency_List.CacheItemList.Clear()
		DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList.Clear()

		' The ProjectQuality family is split by the flag assignment. Its base, grouping and count
		' caches are cleared before the flag is set, and its list, report and to-do caches after.
		DataLayer.ProjectQuality.CacheItemList.Clear()
		DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()
		DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()
		DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()
		DataLayer.ProjectQuality_Count.CacheItemList.Clear()
		' Runs only after the ProjectQuality_Count cache has been emptied without a throw. If any
		' earlier Clear fails, the flag stays as it was. A new line added above that depends on
		' the flag must keep that order in mind.
		IsRefreshMenuCount = True
		' These three ProjectQuality caches are cleared only once the flag is already True.
		DataLayer.ProjectQuality_List.CacheItemList.Clear()
		DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
		DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()

		' Each Tax entity below is cleared as a set of its base, _CodeGen, _List and _SimpleList
		' caches. TaxPayment is split by region into IRS, non-US and US-state lists plus several
		' code-gen caches, all of which are cleared.
		DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()
		DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()
		DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()
		DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()
		DataLayer.TaxDependent.CacheItemList.Clear()
		DataLayer.TaxDependent_CodeGen.CacheItemList.Clear()
		DataLayer.TaxDependent_List.CacheItemList.Clear()
		DataLayer.TaxDependent_SimpleList.CacheItemList.Clear()
		DataLayer.TaxEmployer.CacheItemList.Clear()
		DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()
		DataLayer.TaxEmployer_List.CacheItemList.Clear()
		DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()
		DataLayer.TaxHousehold.CacheItemList.Clear()
		DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear()
		DataLayer.TaxHousehold_List.CacheItemList.Clear()
		DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear()
		DataLayer.TaxIRAContribution.CacheItemList.Clear()
		DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear()
		DataLayer.TaxIRAContribution_List.CacheItemList.Clear()
		DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear()
		DataLayer.TaxPayment.CacheItemList.Clear()
		DataLayer.TaxPayment_IRSList.CacheItemList.Clear()
		DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear()
		DataLayer.TaxPayment_NonUSList.CacheItemList.Clear()
		DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear()
		DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear()
		DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear()
		DataLayer.TaxPayment_USStateList.CacheItemList.Clear()
		DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear()
		DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear()
		DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear()
		DataLayer.TaxProperty.CacheItemList.Clear()
		DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
		DataLayer.TaxProperty_GridList.CacheItemList.Clear()
		DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
		DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()

		' The largest group, ninety-seven TaxReturn caches, each holding one part of a return.
		' None depends on another being cleared first. A throw partway through leaves later
		' sections still filled while earlier ones are empty.
		DataLayer.TaxReturn.CacheItemList.Clear()
		DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear()
		DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear()
		DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear()
		DataLayer.TaxReturn_BankAccount.CacheItemList.Clear()
		DataLayer.TaxReturn_BFR.CacheItemList.Clear()
		DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear()
		DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear()
		DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear()
		DataLayer.TaxReturn_Client.CacheItemList.Clear()
		DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear()
		DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
		DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
		DataLayer.TaxReturn_DateLeftUS.CacheItemList.Clear()
		DataLayer.TaxReturn_Dependent.CacheItemList.Clear()
		DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear()
		DataLayer.TaxReturn_EducationExpense.CacheItemList.Clear()
		DataLayer.TaxReturn_Expenses.CacheItemList.Clear()
		DataLayer.TaxReturn_FATCAAsset.CacheItemList.Clear()
		DataLayer.TaxReturn_FBAR.CacheItemList.Clear()
		DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear()
		DataLayer.TaxReturn_FEIE.CacheItemList.Clear()
		DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear()
		DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
		DataLayer.TaxReturn_Gift.CacheItemList.Clear()
		DataLayer.TaxReturn_Health.CacheItemList.Clear()
		DataLayer.TaxReturn_HomeHistory.CacheItemList.Clear()
		DataLayer.TaxReturn_Household.CacheItemList.Clear()
		DataLayer.TaxReturn_HSAContribution.CacheItemList.Clear()
		DataLayer.TaxReturn_HSADistribution.CacheItemList.Clear()
		DataLayer.TaxReturn_IPPIN.CacheItemList.Clear()
		DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear()
		DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
		DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
		DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear()
		DataLayer.TaxReturn_ISA.CacheItemList.Clear()
		DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear()
		DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear()
		DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear()
		DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear()
		DataLayer.TaxReturn_List.CacheItemList.Clear()
		DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear()
		DataLayer.TaxReturn_Nationality.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSFund.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSInterest.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSPartnership.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSTrust.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList.Clear()
		DataLayer.TaxReturn_OtherInfo.CacheItemList.Clear()
		DataLayer.TaxReturn_PFIC.CacheItemList.Clear()
		DataLayer.TaxReturn_PFICSale.CacheItemList.Clear()
		DataLayer.TaxReturn_ProformaPendingList.CacheItemList.Clear()
		DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear()
		DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear()
		DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear()
		DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear()
		DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
		DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
		DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear()
		DataLayer.TaxReturn_Search.CacheItemList.Clear()
		DataLayer.TaxReturn_Simple.CacheItemList.Clear()
		DataLayer.TaxReturn_SIPP.CacheItemList.Clear()
		DataLayer.TaxReturn_Start.CacheItemList.Clear()
		DataLayer.TaxReturn_StateFiling.CacheItemList.Clear()
		DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear()
		DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
		DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList.Clear()
		DataLayer.TaxReturn_USCharityContribution.CacheItemList.Clear()
		DataLayer.TaxReturn_USDividend.CacheItemList.Clear()
		DataLayer.TaxReturn_USEmploymentIncome.CacheItemList.Clear()
		DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList.Clear()
		DataLayer.TaxReturn_USGovtPayment.CacheItemList.Clear()
		DataLayer.TaxReturn_USInterest.CacheItemList.Clear()
		DataLayer.TaxReturn_USPartnership.CacheItemList.Clear()
		DataLayer.TaxReturn_USProperty.CacheItemList.Clear()
		DataLayer.TaxReturn_USRetirement.CacheItemList.Clear()
		DataLayer.TaxReturn_USSelfEmployment.CacheItemList.Clear()
		DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear()
		DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear()
		DataLayer.TaxReturn_USStudentLoan.CacheItemList.Clear()
		DataLayer.TaxReturn_USTaxPaid.CacheItemList.Clear()
		DataLayer.TaxReturn_USTravel.CacheItemList.Clear()
		DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList.Clear()
		DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear()
		DataLayer.TaxReturn_WebList.CacheItemList.Clear()

		' Tax-return files, self-employment, state filing and unemployment-benefit families are
		' cleared next. Self-employment covers both the non-US and US list and simple-list
		' variants.
		DataLayer.TaxReturnFile.CacheItemList.Clear()
		DataLayer.TaxSelfEmployment.CacheItemList.Clear()
		DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()
		DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()
		DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()
		DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()
		DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()
		DataLayer.TaxStateFiling.CacheItemList.Clear()
		DataLayer.TaxStateFiling_List.CacheItemList.Clear()
		DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear()
		DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear()
		DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear()
		DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear()
		' Team leave and leave allowance are cleared alongside the timesheet and KPI caches in the
		' next group.
		DataLayer.TeamLeave.CacheItemList.Clear()
		DataLayer.TeamLeave_List.CacheItemList.Clear()
		DataLayer.TeamLeaveAllowance.CacheItemList.Clear()

		' Template files, timesheets, timesheet KPI lists, top-data and workflow-action caches are
		' single entries or short lists with no further variants.
		DataLayer.TemplateFile.CacheItemList.Clear()
		DataLayer.Timesheet.CacheItemList.Clear()
		DataLayer.Timesheet_List.CacheItemList.Clear()
		DataLayer.TimesheetKPI_List.CacheItemList.Clear()
		DataLayer.TimesheetKPI_SummaryList.CacheItemList.Clear()
		DataLayer.TopData_TaxReturn.CacheItemList.Clear()
		DataLayer.WorkflowAction_SimpleList.CacheItemList.Clear()

		' User, permission, role-security, row-security and SQL-access caches are cleared last.
		' They are therefore the last to be emptied in a full run, and the first to be left filled
		' if any earlier call throws.
		DataLayer.DBUser.CacheItemList.Clear()
		DataLayer.DBUser_DALSecurity.CacheItemList.Clear()
		DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
		DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
		DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
		DataLayer.DBUser_List.CacheItemList.Clear()
		DataLayer.DBUser_Options.CacheItemList.Clear()
		DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
		DataLayer.DBUserPermission.CacheItemList.Clear()
		DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
		DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
		' Permission caches for both the general and the web forms are cleared here, so neither
		' keeps entries the other has dropped.
		DataLayer.Permissions.CacheItemList.Clear()
		DataLayer.Permissions_Web.CacheItemList.Clear()
		DataLayer.RowSecurity.CacheItemList.Clear()
		DataLayer.SQLAccess.CacheItemList.Clear()
		DataLayer.SQLUser_Invalid.CacheItemList.Clear()
		DataLayer.SQLUser_Missing.CacheItemList.Clear()
		' The scheduled-job and website-action caches close the sequence. Reaching this line means
		' every earlier Clear completed without a throw.
		DataLayer.DBScheduleJob.CacheItemList.Clear()
		DataLayer.WebsiteAction.CacheItemList.Clear()
	End Sub

End Class
End Namespace
