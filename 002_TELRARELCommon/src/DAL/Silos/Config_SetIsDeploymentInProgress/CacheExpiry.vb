' Empties a fixed set of in-memory caches, each held in the shared CacheItemList of a class under
' RENNONOR.DataLayer, so that later reads cannot be answered from entries stored before the call.
' The one shared method, ExpireProcessRelatedCache, takes no arguments and returns nothing. It
' calls Clear on one list after another in straight-line code, with no branch, loop, lock or error
' handling, and part-way through it sets RENNONOR.IsRefreshMenuCount to True. The class keeps no
' state of its own, so its only effects are on those lists and that flag, and a repeated call
' makes the same calls again.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.Config_SetIsDeploymentInProgress
''' <summary>
''' Has only a shared method and no fields, so callers use CacheExpiry.ExpireProcessRelatedCache
''' directly without creating an instance.
''' </summary>
Public Class CacheExpiry

   'There is a custom Expiry call which will clear caches between proceses during nightly run and at the start of the night run via the auto scheduler
   Public Shared Sub ExpireProcessRelatedCache()

      'need to remove DB Cache Items:
      'DBSchedule
      'DBScheduleJob
      'DBScheduler_List
      'ErrorLog_SQLTimeoutAlertText
      'ErrorLog_SQLTimeoutList
      'SQLAccess
      'SQLUser_Invalid
      'SQLUser_Missing
      'Config
      'Config_UpdateScript

      'need to do Code cache items

      RENNONOR.DataLayer.CalendarYear.CacheItemList.Clear()
      ' From CalendarYear down to WorkflowAction the calls run in largely alphabetical order by
      ' class name, ignoring case, so a new data-layer cache belongs in its alphabetical slot
      ' here. The groups after that block (the other DBUser lists, SQL access, Config and
      ' scheduler caches) sit outside that order. No handler wraps any call, so if one Clear
      ' throws, the exception goes to the caller and every list after it keeps its entries.
      RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear()
      RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear()
      RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear()
      RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear()
      ' The client caches are cleared as a set, the single-record cache together with its list,
      ' search, export and team-member views, so that no view keeps rows the others have dropped.
      RENNONOR.DataLayer.Client.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
      ' Pairs with TaxReturn_ReadyToSendToCCH further down; both ready-to-send caches are emptied
      ' in the same call.
      RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear()
      RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear()
      ' Only four DBUser caches appear in the alphabetical block; DBUser, DBUser_DALSecurity,
      ' DBUser_List, DBUser_Options and the other DBUser lists are cleared later in their own
      ' group, so both places must be checked when adding a DBUser cache.
      RENNONOR.DataLayer.DBUser_Internal.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear()
      RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear()
      RENNONOR.DataLayer.EventLog_CCHClientExport.CacheItemList.Clear()
      RENNONOR.DataLayer.EventLog_CCHTaxReturnExport.CacheItemList.Clear()
      RENNONOR.DataLayer.EventLog_CCHTaxReturnImport.CacheItemList.Clear()
      ' Each class here holds its own separate list, so clearing one cache leaves the others
      ' untouched; every cache that must expire needs its own line.
      RENNONOR.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
      RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear()
      RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear()
      RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
      RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear()
      ' The four efficiency views (by client, by project, by team member and the plain list) are
      ' separate caches and are all cleared together.
      RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear()
      RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear()
      RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear()
      RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear()
      ' The ProjectQuality caches are split around the flag assignment below: the base cache, the
      ' three breakdown lists and the count are cleared before it, and the list and report list
      ' after it.
      RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()
      RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()
      RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()
      RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()
      RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()

      ' This is the only assignment in the method; every other line is a Clear call. Because it
      ' comes after ProjectQuality_Count and before ProjectQuality_List, an exception from any
      ' later Clear leaves the flag already True while the lists after this point still hold their
      ' entries.
      RENNONOR.IsRefreshMenuCount = True 'last RENNONOR count refresh flag

      RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
      RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
      ' From here each tax entity is cleared with its variants together: the entity cache, its
      ' CodeGen cache and its list and simple-list caches, sometimes split into Paid/Received or
      ' US/NonUS forms. Leaving out one variant would leave that cache serving entries the others
      ' no longer hold.
      RENNONOR.DataLayer.TaxAlimony.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDependentExpense.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDividend.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList.Clear()
      ' Dividends, like interest, payments and self-employment below, keep separate US and NonUS
      ' caches, each with a full list and a simple list, so each entity has four lists cleared
      ' here beside its base and CodeGen caches.
      RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDividend_USList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxExpense.CacheItemList.Clear()
      ' TaxExpense has three views (FEIE, NonUS and US), each with its own list and simple-list
      ' cache, besides the base cache; there is no CodeGen cache for it in this sequence.
      RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxExpense_USList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxInterest.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxInterest_USList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear()
      ' TaxPayment has no plain CodeGen cache; instead it clears four separate US CodeGen caches
      ' (estimate, extension, state prior-year balance and state refund) along with its IRS, NonUS
      ' and US-state lists.
      RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear()
      ' The property-expense caches include both a full list and a plain list, and both are
      ' cleared.
      RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear()
      ' The base TaxReturn cache is cleared first, followed by one cache per TaxReturn_ section in
      ' alphabetical order, from AdvanceChildTaxCredit to WebList.
      RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_Client.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_Health.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_Household.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear()
      ' The two consent caches are distinct classes, and each is cleared on its own line.
      RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear()
      ' The list, search, simple and web-list caches of tax returns are cleared in their
      ' alphabetical slots among the section caches rather than next to the base cache.
      RENNONOR.DataLayer.TaxReturn_List.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
      ' Matches Client_ReadyToSendToCCH in the client block; both are cleared in the same call.
      RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_Search.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_Start.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear()
      ' TaxSelfEmployment, its expense caches and its vehicle caches each follow the same US/NonUS
      ' list and simple-list pattern. The expense group uses an OtherCodeGen cache instead of a
      ' plain CodeGen cache.
      RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear()
      ' The state-filing list caches are cleared here, apart from TaxReturn_StateFiling and
      ' TaxReturn_StateFilingIdentity, which are cleared in the TaxReturn block.
      RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear()
      ' Two tax-year caches, the add-tax-return list and the tax-return import, end the tax
      ' section before the timesheet, top-data and workflow caches.
      RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxYear_CCHTaxReturnImport.CacheItemList.Clear()
      RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()
      RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
      RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheItemList.Clear()

      ' This group holds the rest of the user caches outside the alphabetical order: the base user
      ' cache, its security, option and SQL Server lists, the three pending-email flags and
      ' Permissions.
      RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_DALSecurity.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_Options.CacheItemList.Clear()
      RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
      ' Permissions is cleared in the same group as the user caches, after all of them.
      RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
      'DBAgent related DB Silos

      RENNONOR.DataLayer.SQLAccess.CacheItemList.Clear()
      ' Together with SQLAccess just above, these two user caches match three of the database
      ' items named at the top of the method.
      RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
      RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()

      'expire Config

      RENNONOR.DataLayer.Config.CacheItemList.Clear()
      ' Cleared immediately after Config, so both configuration caches are empty at the same point
      ' in the sequence.
      RENNONOR.DataLayer.Config_UpdateScript.CacheItemList.Clear()

      ' The schedule, schedule job and scheduler list caches and the two SQL timeout error-log
      ' caches are the rest of the database items named at the top of the method.
      RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
      RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
      RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()
      RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
      RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()
      ' WebsiteAction is cleared last. It is not among the database items listed at the top of the
      ' method but still belongs to this sequence.
      RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()

   End Sub


End Class
End Namespace
