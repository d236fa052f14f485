' Empties a fixed set of in-memory caches, one CacheItemList per RENNONOR.DataLayer type, in one
' shared call, and raises a single menu-count flag along the way. The caller invokes
' ExpireSaveRelatedCache with no arguments, and control runs straight down the list with no
' branches, so every call clears the same caches whatever changed. The only state touched is each
' listed type's CacheItemList and RENNONOR.IsRefreshMenuCount, both reached through type names
' rather than instances, so the effect is seen by all code in the application domain that uses
' those types.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Office

    ''' <summary>
    ''' Holds no fields and is never instantiated here; its single Shared method is the whole
    ''' surface, so callers write CacheExpiry.ExpireSaveRelatedCache() directly.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' There is no Try block, so an exception from any Clear propagates to the caller and stops
        ''' the sequence at that point. For example, if Client_Search's Clear throws,
        ''' Client_TaxReturnReminderList and every cache after it keep their entries and
        ''' IsRefreshMenuCount is not set. A cached data-layer type missing from this list keeps its
        ''' entries after the call, so a new one needs its own line here to be emptied with the
        ''' rest.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' Each line only calls Clear and reads no result, so no step depends on an earlier
            ' one; order matters only for which caches have been emptied if a Clear throws
            ' partway.
            RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear()
            RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear()

            ' The tax-return export log is cleared with its _EmailNotificationList variant, just
            ' as the client export log is above, so a log cache is never emptied without its
            ' notification list when the call completes.
            RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear()
            RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear()

            ' Blank lines group a base type with the variants sharing its name prefix; placing a
            ' new variant inside its prefix group makes it easy to check that a family is cleared
            ' in full.
            RENNONOR.DataLayer.Client.CacheItemList.Clear()

            ' Seven Client_ variants follow; clearing only Client above would leave these list,
            ' search and per-client views holding their entries.
            RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear()
            RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear()

            ' ClientPrice_PrevYear is cleared together with the other ClientPrice caches, so no
            ' variant of this family survives the call.
            RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ClientPrice_PrevYear.CacheItemList.Clear()

            ' DBUser caches are split between this block and a second one near the end; each
            ' DBUser name appears only once across the two, so adding a variant means checking
            ' both blocks first.
            RENNONOR.DataLayer.DBUser_Internal.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear()

            ' EngagementLetter_IsTermsEmailRequired is a flag-style cache, yet it is emptied
            ' exactly like the list caches beside it.
            RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear()

            RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear()
            RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear()
            RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear()

            ' Both LegacyProject caches are cleared, the base type and its _List variant.
            RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear()
            RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear()

            ' Office and its two list variants are emptied together, leaving no Office cache
            ' populated.
            RENNONOR.DataLayer.Office.CacheItemList.Clear()

            RENNONOR.DataLayer.Office_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Office_SimpleList.CacheItemList.Clear()

            ' Seventeen Project_ variants follow, including KPI summaries and pipeline performance
            ' lists; report-style caches are emptied along with record caches, with no filter by
            ' kind.
            RENNONOR.DataLayer.Project.CacheItemList.Clear()

            RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_ChildList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_FileholderList.CacheItemList.Clear()
            ' Project_HasWorkFlowTypeChangedCount is a count-style cache, and it is cleared the
            ' same way as the list caches around it.
            RENNONOR.DataLayer.Project_HasWorkFlowTypeChangedCount.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_List.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_RelatedList.CacheItemList.Clear()
            RENNONOR.DataLayer.Project_SimpleList.CacheItemList.Clear()

            ' The six ProjectEfficiency caches cover the by-client, by-project and by-team-member
            ' views along with the list and performance caches.
            RENNONOR.DataLayer.ProjectEfficiency.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList.Clear()

            ' ProjectQuality is the only family whose clearing also raises a flag; the flag is set
            ' alongside ProjectQuality_Count.
            RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()
            ' The colon joins two statements on one line: IsRefreshMenuCount becomes True only
            ' after ProjectQuality_Count's Clear has returned, and it is the only flag this method
            ' touches. The method never sets it back to False.
            RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear() : RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
            RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()

            RENNONOR.DataLayer.ServiceLine.CacheItemList.Clear()

            ' From here most Tax families share a pattern of base type, _CodeGen and list
            ' variants; each family is cleared with all its variants, so a cache is not left
            ' holding entries that its base type no longer has.
            RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()

            RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()

            ' TaxEmployer, TaxHousehold and TaxIRAContribution each follow the same four-cache
            ' pattern: base, _CodeGen, _List and _SimpleList.
            RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()

            RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear()

            RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear()

            ' TaxPayment has eleven caches: the base, IRS, NonUS and USState list pairs,
            ' USStateList, and four _CodeGen variants; all of them are cleared.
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

            ' TaxPropertyExpense_FullList carries a different prefix but sits in the TaxProperty
            ' group, so a search for TaxProperty_ alone will not find it.
            RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()

            ' TaxReturn is cleared first, then its variants; the TaxReturn_ list that follows is
            ' ordered by name ignoring case, so a missing or duplicate entry can be spotted by
            ' position.
            RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()

            ' The TaxReturn_ block holds matching NonUS and US families side by side, for example
            ' NonUSDividend and USDividend; each is its own cache and must be listed on its own.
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
            RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear()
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
            RENNONOR.DataLayer.TaxReturn_ProformaPendingList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
            ' TaxReturn_QuestionScreenCount is distinct from TaxReturn_QuestionScreen, and both
            ' are emptied.
            RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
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
            RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()

            ' TaxSelfEmployment keeps separate NonUS and US list pairs, and all four are cleared
            ' along with the base and _CodeGen caches.
            RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()

            ' TaxStateFiling is a separate family from TaxReturn_StateFiling above; clearing one
            ' does not empty the other, so both appear.
            RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear()

            ' TaxUnemploymentBenefit is likewise separate from TaxReturn_NonUSUnemploymentBenefit
            ' and TaxReturn_USUnemploymentBenefit.
            RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear()
            RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear()

            ' Timesheet and Timesheet_List are the only two timesheet caches emptied here.
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
            RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()

            ' TopData_TaxReturn sits outside the TaxReturn group because of its prefix, so it must
            ' be kept in mind when that group changes.
            RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()

            ' Only the _SimpleList variant of WorkflowAction is cleared; no base WorkflowAction
            ' cache appears in this method.
            RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheItemList.Clear()

            ' The remaining DBUser caches, including the pending-email flags and
            ' DBUser_DALSecurity, are cleared here, after all tax and project caches.
            RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_DALSecurity.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_Options.CacheItemList.Clear()
            RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()

            ' The permission and SQL access caches come last, so they are the first to be left
            ' populated if any earlier Clear throws.
            RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
            RENNONOR.DataLayer.SQLAccess.CacheItemList.Clear()
            RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
            RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
        End Sub

    End Class

End Namespace
