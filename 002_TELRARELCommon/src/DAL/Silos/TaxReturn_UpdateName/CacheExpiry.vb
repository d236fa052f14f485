' Clears a fixed set of data-layer caches in a single call and raises a menu-count refresh flag
' partway through. One Shared method calls Clear on the CacheItemList of 319 RENNONOR.DataLayer
' types, from Address through TSJType_Usage, and sets RENNONOR.IsRefreshMenuCount to True once
' among them. It takes no arguments and returns nothing, so callers invoke it on the class with no
' setup and no instance. No key or filter is passed, so each Clear applies to its whole list
' rather than to the entries of one record. The calls run in source order with no error handling,
' so an exception from any Clear propagates and skips every line after it.
Imports TELRAREL.Common.DAL.Helpers.Extensions
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_UpdateName
''' <summary>
''' Has no fields and no instance members; all behaviour sits in one Shared method, so an instance
''' adds nothing and the class is used by name only.
''' </summary>
Public Class CacheExpiry
#Region " ExpireProcessRelatedCache "

    ''' <summary>
    ''' Each statement reaches CacheItemList through a type name rather than an object, so each list
    ''' is a single shared member of that type, and clearing it affects every later reader of that
    ''' type in the same process. Nothing is returned or logged, so the only sign that every line
    ''' ran is that the method returned without an exception.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        ' The sequence is grouped by the leading entity in each type name (Address, CCH export
        ' logs, ChangeLog, Client, EngagementLetter, Project, Tax, Timesheet, TopData, TSJType),
        ' so a new type belongs beside others with the same prefix, where a missing line is
        ' easiest to spot.
        RENNONOR.DataLayer.Address.CacheItemList.Clear
        RENNONOR.DataLayer.CalendarYear.CacheItemList.Clear
        ' Each export-log type is followed by its matching _EmailNotificationList type, so a log
        ' and its notification list are cleared in the same call.
        RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear
        RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear
        RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear
        RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear
        ' ChangeLog contributes three types (base, _List, _ReportList); each has its own
        ' CacheItemList, so clearing only the base type would leave the list and report variants
        ' as they were.
        RENNONOR.DataLayer.ChangeLog.CacheItemList.Clear
        RENNONOR.DataLayer.ChangeLog_List.CacheItemList.Clear
        RENNONOR.DataLayer.ChangeLog_ReportList.CacheItemList.Clear
        ' Client accounts for eight types, from Client to Client_TeamMemberList; every derived
        ' client view is listed separately because each is cleared only through its own
        ' CacheItemList.
        RENNONOR.DataLayer.Client.CacheItemList.Clear
        RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear
        RENNONOR.DataLayer.Client_List.CacheItemList.Clear
        RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear
        RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear
        RENNONOR.DataLayer.Client_Search.CacheItemList.Clear
        RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear
        RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear
        ' DBUser_WebEmailVerify is the only DBUser type here and sits between the Client and
        ' EngagementLetter groups by name; another DBUser type would go beside it.
        RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear
        ' Four EngagementLetter types follow. As with every group, a type later added under this
        ' prefix is not cleared until a line for it is added here, because nothing enumerates
        ' types automatically.
        RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear
        RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear
        RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear
        RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear
        ' LegacyProject is kept as a separate prefix from Project, so its two types are cleared on
        ' their own lines and are not covered by the Project group below.
        RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear
        RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear
        ' Seventeen Project types are cleared, lines Project through Project_SimpleList, including
        ' child, related, fileholder and performance views.
        RENNONOR.DataLayer.Project.CacheItemList.Clear
        RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear
        RENNONOR.DataLayer.Project_ChildList.CacheItemList.Clear
        RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear
        ' Seven KPI performance views (DIH and DIR variants) are cleared in a row; the summary,
        ' by-team-member and by-complexity variants are distinct types, so each needs its own
        ' Clear.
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
        ' ProjectEfficiency has six types. Project_SimpleList above comes first only because the
        ' names are grouped by prefix, so the ProjectEfficiency group starts after all Project_
        ' names.
        RENNONOR.DataLayer.ProjectEfficiency.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList.Clear
        ' ProjectQuality contributes eight Clear calls, split by the flag assignment below into
        ' five before it and three after it.
        RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear
        ' The flag is raised right after ProjectQuality_Count is cleared and before the remaining
        ' ProjectQuality lists. Nothing here sets it back to False, so it stays True until other
        ' code changes it. It comes after 52 Clear calls: an exception in any of those leaves the
        ' flag as it was, while an exception in any later Clear leaves it already True with the
        ' later lists not cleared.
        RENNONOR.IsRefreshMenuCount = True
        ' Clearing resumes with the last three ProjectQuality lists. Moving the flag line after
        ' them changes only which failures leave it unset, not the final state when every call
        ' succeeds.
        RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear
        RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear
        ' From here the Tax entities mostly follow a pattern of a base type plus _List and
        ' _SimpleList, often with a _CodeGen type as well; TaxAdvanceChildTaxCredit has the
        ' three-type form with no _CodeGen.
        RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.CacheItemList.Clear
        RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_SimpleList.CacheItemList.Clear
        ' TaxAlimony shows the split form with six types: base, _CodeGen, then a list and simple
        ' list for each of Paid and Received, giving 1 + 1 + 2 + 2 = 6 Clear calls.
        RENNONOR.DataLayer.TaxAlimony.CacheItemList.Clear
        RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList.Clear
        ' The capital-gain family spans fourteen types: TaxCapitalGain and TaxCapitalGainProperty
        ' with four each, then TaxCapitalGainPropertyImprovement and
        ' TaxCapitalGainPropertyRentalPeriod with three each, having no _CodeGen.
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
        ' TaxCompany has only three types (base, _List, _SimpleList); unlike its neighbours, it
        ' has no _CodeGen line.
        RENNONOR.DataLayer.TaxCompany.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCompany_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxCompany_SimpleList.CacheItemList.Clear
        ' The three dependent entities (TaxDependent, TaxDependentExpense, TaxDependentProvider)
        ' each follow the full four-type pattern, so twelve Clear calls run here.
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
        ' TaxDividend splits its lists by NonUS and US rather than having one _List, so it clears
        ' six types: base, _CodeGen and a list plus simple list for each side.
        RENNONOR.DataLayer.TaxDividend.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDividend_USList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear
        ' TaxEmployer and TaxEmployment each use the four-type pattern, while
        ' TaxEmploymentStockOption has no _CodeGen and uses the NonUS/US split, giving 4 + 4 + 5 =
        ' 13 types.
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
        ' TaxExpense has a base type plus a list and simple list for each of FEIE, NonUS and US,
        ' giving 1 + 3 × 2 = 7 types; here each simple list comes before its list.
        RENNONOR.DataLayer.TaxExpense.CacheItemList.Clear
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
        ' TaxGift has nine types, with FromCorp, FromPerson and ToPerson splits and a
        ' TSJType-specific _CodeGen; TSJType_Usage, at the end of the method, is cleared there
        ' rather than here because of its name.
        RENNONOR.DataLayer.TaxGift.CacheItemList.Clear
        RENNONOR.DataLayer.TaxGift_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxGift_FromCorpList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxGift_FromCorpSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxGift_FromPersonList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxGift_FromPersonSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxGift_ToPersonList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxGift_ToPersonSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList.Clear
        ' TaxHomeHistory and TaxHousehold each use the four-type pattern, so eight Clear calls run
        ' here.
        RENNONOR.DataLayer.TaxHomeHistory.CacheItemList.Clear
        RENNONOR.DataLayer.TaxHomeHistory_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxHomeHistory_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxHomeHistory_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear
        RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear
        ' TaxInterest has the same six-type NonUS/US shape as TaxDividend, so a change to one
        ' shape usually has a counterpart in the other.
        RENNONOR.DataLayer.TaxInterest.CacheItemList.Clear
        RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxInterest_USList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList.Clear
        ' TaxIRAContribution uses the plain four-type pattern.
        RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear
        RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear
        ' TaxPayment has eleven types with no plain _List or _CodeGen: IRS, NonUS and USState list
        ' pairs plus four USEstimate, USExtension, USStatePriorYearBalance and USStateRefund
        ' _CodeGen types.
        RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear
        ' TaxPFIC and TaxPFICSale each clear three types (base, _List, _SimpleList).
        RENNONOR.DataLayer.TaxPFIC.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPFIC_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPFICSale.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList.Clear
        ' TaxProperty uses _GridList instead of _List, and TaxPropertyExpense has _FullList and
        ' _List but no _SimpleList, so these groups are exceptions to the usual four-type shape.
        RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear
        RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear
        ' TaxPropertyImprovement uses the plain four-type pattern.
        RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList.Clear
        ' The TaxReturn block is the largest, 103 types from TaxReturn to TaxReturn_WinScreenList,
        ' about a third of the 319 lists cleared by this method.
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
        RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear
        ' IRSConsent1 and IRSConsent2 are separate types with separate lists, so both lines are
        ' needed.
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
        ' QuestionScreen, QuestionScreenCount and QuestionSet sit here, while
        ' TaxReturn_ValidQuestionSet appears further down because of the grouping by name; related
        ' types are not always adjacent.
        RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_Search.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_Start.CacheItemList.Clear
        ' TaxReturn_StateFiling and TaxReturn_StateFilingIdentity are cleared here, separately
        ' from the TaxStateFiling group further down, because they belong to the TaxReturn_
        ' prefix.
        RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_SubTitleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear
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
        ' TaxReturnFile has no underscore, so by the grouping it falls after every TaxReturn_
        ' type.
        RENNONOR.DataLayer.TaxReturnFile.CacheItemList.Clear
        ' The self-employment family clears eighteen types: TaxSelfEmployment,
        ' TaxSelfEmploymentExpense and TaxSelfEmploymentVehicle with six each. Expense uses
        ' _OtherCodeGen where the other two use _CodeGen.
        RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear
        RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear
        ' TaxStateFiling clears three types (base, _List, _SimpleList).
        RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear
        RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear
        ' TaxTrip has a base type, _CodeGen and _List but no _SimpleList, so three Clear calls
        ' run; TaxUnemploymentBenefit below has three with no _CodeGen.
        RENNONOR.DataLayer.TaxTrip.CacheItemList.Clear
        RENNONOR.DataLayer.TaxTrip_CodeGen.CacheItemList.Clear
        RENNONOR.DataLayer.TaxTrip_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear
        RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear
        RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear
        ' TaxYear_AddTaxReturnList is the only TaxYear type cleared here.
        RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList.Clear
        ' Timesheet clears its base type and _List.
        RENNONOR.DataLayer.Timesheet.CacheItemList.Clear
        RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear
        ' TopData_TaxReturn is grouped by its TopData prefix rather than with the TaxReturn block.
        RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear
        ' This is the final call; once it returns, Clear has run on all 319 lists above and the
        ' menu-count flag is True.
        RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear

    End Sub

#End Region

End Class
End Namespace
