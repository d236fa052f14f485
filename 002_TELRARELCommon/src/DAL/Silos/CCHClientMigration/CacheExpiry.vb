' Empties the CacheItemList of every entry named below under
' TELRAREL.Common.Helpers.RENNONOR.DataLayer. These cover export logs, clients, client prices,
' users, engagement letters, projects and their performance, efficiency and quality lists, the tax
' entity families, the TaxReturn sections, timesheets and the permission and SQL user lists. The
' one shared method takes no input and keeps no state of its own; it works only on static
' CacheItemList members, so any caller can reach it at any time without setup. Besides the clears
' it sets RENNONOR.IsRefreshMenuCount to True. A data-layer cache is emptied here only if it has
' its own line below.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.CCHClientMigration
  ''' <summary>
  ''' The class has no fields and no instance members, so the shared method below is its whole
  ''' behaviour and creating an instance adds nothing to it.
  ''' </summary>
  Public Class CacheExpiry
    ''' <summary>
    ''' Each statement clears one static list through its full namespace path, so no statement
    ''' relies on an instance or on the Imports above. No Try block wraps the calls. If one Clear
    ''' throws, the method stops at that line, the lists above it stay empty and every list further
    ''' down keeps its entries. No lock is taken either, so code running at the same moment can see
    ''' some lists already emptied and others still filled.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()
      ' Export-log group. The client and tax-return export logs are cleared together with their
      ' email-notification lists, so after the call no notification list is left for a log whose
      ' own list was just emptied.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear()

      ' Client group. The Client list and each client-keyed view (export, list, efficiency,
      ' ready-to-send, search, reminder and team-member lists) are cleared as one block. A new
      ' cached Client_ view needs its own Clear line here, or it keeps its entries after this
      ' method runs.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear()

      ' Extension types are cleared in all three forms: the single item, the per-project lookup
      ' and the full list. A lookup by project therefore cannot return an entry that the plain
      ' list no longer holds.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientExtensionType.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientExtensionType_ByProjectID.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientExtensionType_List.CacheItemList.Clear()

      ' Client prices include the prior-year list, so a call here also discards cached
      ' previous-year figures along with the current ones.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientPrice_PrevYear.CacheItemList.Clear()

      ' First of two DBUser groups. The remaining DBUser lists, including DBUser itself, are
      ' cleared near the end next to Permissions and the SQL lists. No DBUser list appears in both
      ' groups, so each one is emptied exactly once per call.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Internal.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear()

      ' The engagement-letter single item and its terms-email flag list are cleared before the
      ' list forms below. The blank line between the pairs only groups them visually; no statement
      ' between them depends on the first pair.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear()

      ' Both the full and the simple engagement-letter lists are emptied, so neither view keeps
      ' rows after the call.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear()

      ' Legacy projects are a separate family from Project. Clearing Project below does not touch
      ' these, so both pairs of lines are needed.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear()

      ' Project group, the largest non-tax block. It clears the single Project list and every
      ' list, count and report view of projects kept under RENNONOR.DataLayer with a Project_
      ' prefix.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_ChildList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear()
      ' The DIH and DIR KPI lists are each cleared in detail and summary form, including the
      ' complexity and team-member breakdowns. After the call none of these forms keeps cached
      ' rows, so a summary and its detail cannot differ because only one was emptied.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_FileholderList.CacheItemList.Clear()
      ' Project_HasWorkFlowTypeChangedCount holds a count rather than rows. It is cleared like any
      ' list, so the next read of it cannot reuse a count from before this call.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_HasWorkFlowTypeChangedCount.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_List.CacheItemList.Clear()
      ' The two pipeline-performance lists, by team role and overall, are cleared together, so
      ' neither view keeps cached rows that the other has dropped.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_RelatedList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_SimpleList.CacheItemList.Clear()

      ' Project actions are cleared in item and list form as their own pair, apart from the
      ' Project block above.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectAction.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectAction_List.CacheItemList.Clear()

      ' The efficiency group clears the base list and each breakdown: by client, project and team
      ' member, the full list, and team-member performance.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList.Clear()

      ' Quality group. The item, assessor, team-member, role and count lists are cleared before
      ' the flag is set. The list, report and to-do lists are cleared after it.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()
      ' The only assignment in the method that is not a Clear. It sets RENNONOR.IsRefreshMenuCount
      ' to True and never back to False here, so calling the method again leaves it True. Whatever
      ' reads the flag is responsible for acting on it and resetting it.
      TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
      ' The rest of the quality lists are emptied after the flag. Since the flag is a plain
      ' assignment, its position between clears does not change which lists end up empty.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()

      ' The tax entity families from here follow a shared pattern: the item list, a _CodeGen list,
      ' a full list and a simple list. Each family is cleared in that order. A new family would
      ' follow the same four lines.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()

      ' Employer family, cleared in the same four forms as the capital-gain property family above.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()

      ' Household family in the same four forms; TaxReturn_Household further down is a separate
      ' list and is cleared there.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear()

      ' IRA contribution family in the same four forms.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear()

      ' Tax payments are split by IRS, non-US and US state, with simple forms and several _CodeGen
      ' lists for estimates, extensions, prior-year balances and refunds. The item list comes
      ' first, then each split.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear()

      ' The remaining US state payment lists continue the same family. The blank line above does
      ' not separate a different group.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear()

      ' Tax property is cleared in item and _CodeGen form here and in grid and simple form just
      ' after. TaxPropertyExpense_FullList belongs to the same block.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()

      ' The grid and simple property lists and the full property-expense list complete the
      ' property family. Clearing only some of them would leave the others with their entries
      ' after this call.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()

      ' TaxReturn group, one line per return section from AdvanceChildTaxCredit onward in
      ' alphabetical order. Each section keeps its own CacheItemList, so clearing TaxReturn alone
      ' does not empty any of them.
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
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear()
      ' Data-submission report and its required flag are separate lists; both are cleared so
      ' neither keeps a value the other has lost.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear()
      ' FATCA and FBAR assets and FEIE expenses are cleared next to their parent sections in the
      ' same run.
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
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear()
      ' Both IRS consent lists and the stimulus-payment list are separate entries. A consent form
      ' added later needs its own line like these.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList.Clear()

      ' The second run of TaxReturn sections continues in alphabetical order from MaritalStatus to
      ' WinScreenList. A new section fits best in its alphabetical place so the block stays easy
      ' to check against the data layer.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList.Clear()
      ' The non-US income, pension, employment, fund, trust and tax-paid sections are each cleared
      ' on their own. Their US counterparts follow further down as separate lists.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear()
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
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ProformaPendingList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear()
      ' Question screens, screen counts and question sets are cleared together with
      ' ValidQuestionSet below. A question flow cannot mix a fresh set with a stale count held in
      ' another of these lists.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
      ' TaxReturn_ReadyToSendToCCH is a different list from Client_ReadyToSendToCCH cleared
      ' earlier, so both lines are needed.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
      ' The US income and deduction sections run alphabetically from CapitalGainNonProperty to
      ' UnemploymentBenefit. They mirror the non-US sections above, but each is still a list of
      ' its own.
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
      ' The closing TaxReturn lines cover question-set validity, virtual currency and the web and
      ' WinScreen list views, finishing the TaxReturn block.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()

      ' Self-employment family in the item, _CodeGen, and non-US and US full and simple forms.
      ' Each form is cleared, so no view keeps entries after the call.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()

      ' State-filing family in item, list and simple form. TaxReturn_StateFiling and
      ' TaxReturn_StateFilingIdentity above are separate lists.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear()

      ' Unemployment-benefit family in item, list and simple form, apart from the TaxReturn_
      ' unemployment sections above.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear()

      ' The timesheet lists, the tax-return top-data list and the workflow action simple list are
      ' cleared here as one short block before the user and access lists.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheItemList.Clear()

      ' Second DBUser group, covering DBUser itself, the security and pending-email lists, options
      ' and the SQL server list. Together with the earlier group it empties every DBUser list this
      ' method names.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Options.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
      ' Permissions, SQL access and the invalid and missing SQL user lists are the last clears. An
      ' exception in any earlier Clear leaves these lists with their entries.
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLAccess.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
      TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
    End Sub
  End Class
End Namespace
