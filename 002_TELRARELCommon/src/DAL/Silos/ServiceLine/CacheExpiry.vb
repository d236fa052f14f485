' Invalidates the shared per-type caches of the RENNONOR data layer in one sweep: it passes each
' listed DataLayer type's CacheItemList to Extensions.Clear and raises the
' RENNONOR.IsRefreshMenuCount flag part way through. The single Shared method takes no arguments
' and reads no input, so every call touches the same fixed set of types in the same written order,
' whatever record was saved. Control runs straight down the list with no branching, loops or error
' handling. The written order therefore decides which lists have already been handed to Clear when
' an exception stops the sweep. Callers need no instance and no prior setup call.
Namespace DAL.Silos.ServiceLine


''' <summary>
''' Holds no fields of its own. The only state it touches is the shared CacheItemList of each
''' RENNONOR.DataLayer type and the RENNONOR.IsRefreshMenuCount flag.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Shared and parameterless, so every call passes the whole fixed list to Clear rather than
    ''' only the types touched by a given save, and a caller cannot narrow the sweep. Each line
    ''' names its target by full namespace path, so the method holds no locals and nothing flows
    ''' from one call to the next; the only coupling between lines is their order. No lock is taken
    ''' here, so any coordination with threads reading the same shared lists has to come from Clear
    ''' or from the callers.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

        ' The entries run in roughly alphabetical order of type name from here down to
        ' WorkflowAction_SimpleList, and a trailing group of DBUser, permission and SQL user types
        ' follows. Keeping to that layout makes it easier to see whether a type is already present
        ' before adding another line. A DataLayer type whose CacheItemList is not named somewhere
        ' in this method is never passed to Clear by it.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList)
        ' The Client entries cover the base type plus its list, search and related variants. Each
        ' variant has its own CacheItemList, so clearing Client alone would not reach Client_List
        ' or Client_Search, which is why each one gets its own line.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_CCHExport.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList)
        ' Only four DBUser variants sit here in name order. DBUser itself and its other variants
        ' are cleared in the trailing group at the end of the method, so check both places when
        ' adding or removing a DBUser type.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Internal.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Search.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList)
        ' LegacyProject and Office each contribute a base entry and a _List entry. As elsewhere in
        ' this method, each pair is two separate shared lists, and each must be named to be passed
        ' to Clear.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Office.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Office_List.CacheItemList)
        ' The Project block runs from here to Project_SimpleList and includes the KPI and pipeline
        ' performance variants. Those are separate types with their own shared lists, so every
        ' call passes all of them to Clear, whatever was saved.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_ChildList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList)
        ' The DIH and DIR KPI entries are kept in name order, which puts the detail and summary
        ' lists of each name next to each other. Removing one of a pair still leaves the other
        ' being cleared.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceByProjectComplexitySummaryList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIHKPIPerformanceSummaryList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceByTeamMemberSummaryList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_DIRKPIPerformanceSummaryList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_FileholderList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_HasWorkFlowTypeChangedCount.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_List.CacheItemList)
        ' Four pipeline performance entries follow, by team role and overall, each in detail and
        ' summary form. They are cleared one after another in the order written.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceByTeamRoleSummaryList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_PipelinePerformanceSummaryList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_RelatedList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_SimpleList.CacheItemList)
        ' The ProjectEfficiency block holds the base type and five list variants.
        ' Client_ProjectEfficienyList earlier in the method is a separate type named under Client,
        ' so these lines do not cover it.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList)
        ' The flag assignment below splits the ProjectQuality block. The base type, the three By
        ' lists and ProjectQuality_Count are passed to Clear before the flag is set, while
        ' ProjectQuality_List, _ReportList and _ToDoList are passed after it.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList)
        ' ProjectQuality_Count is the last list handed to Clear before IsRefreshMenuCount is set.
        ' An exception from this or any earlier line leaves the flag at whatever value it had
        ' before the call.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList)
        ' Set to True on every call that reaches this line; this method never sets it back to
        ' False, so clearing it is left to whatever code reads it. If any Clear call after this
        ' point throws, the flag is already True while the remaining lists below have not been
        ' passed to Clear. Moving this assignment changes which failures leave the flag raised.
        ' Putting it last would make it True only when every list before it had been passed to
        ' Clear without an exception.
        TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
        ' The remaining ProjectQuality lists are cleared after the flag. The flag being True
        ' therefore does not by itself show that these three lines, or any below them, have run.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList)
        ' ServiceLine and ServiceLineRole sit among the other types in name order even though the
        ' enclosing namespace is DAL.Silos.ServiceLine. Nothing here limits the sweep to
        ' service-line types; the lists cleared span clients, projects, tax data, timesheets and
        ' users.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ServiceLine.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.ServiceLineRole.CacheItemList)
        ' From here the tax entity types follow a shared pattern of a base type plus _CodeGen,
        ' _List and _SimpleList variants, as seen for TaxCapitalGainProperty, TaxEmployer,
        ' TaxHousehold and TaxIRAContribution. Each variant is a separate shared list, so a new
        ' variant added to one of these families needs its own line here to be passed to Clear.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList)
        ' TaxPayment has the widest set of variants outside TaxReturn: IRS, NonUS and USState
        ' lists with their simple forms, plus several CodeGen types. They appear in name order,
        ' which interleaves the US estimate, extension, state list and state CodeGen entries
        ' rather than grouping them by kind.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList)
        ' TaxProperty follows the family pattern with a _GridList in place of _List.
        ' TaxPropertyExpense_FullList is a separate type that sits right after it in name order.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList)
        ' The TaxReturn block is the largest in the method and runs down to
        ' TaxReturn_WinScreenList. Each TaxReturn_ type is its own shared list, and the method
        ' takes no input, so every one of them is passed to Clear on every call.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Client.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList)
        ' Some TaxReturn entries carry names of reports, counts or flags rather than records, such
        ' as TaxReturn_DataSubmissionReportRequired and TaxReturn_QuestionScreenCount. They are
        ' handed to Clear in the same pass as the record types, placed by name rather than by
        ' kind.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Health.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Household.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList)
        ' TaxReturn_IRSConsent1 and TaxReturn_IRSConsent2 are distinct types with separate lists.
        ' Each has its own line and is passed to Clear on its own.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList)
        ' The NonUS entries run from here to TaxReturn_NonUSUnemploymentBenefit, and the US
        ' entries start further down at TaxReturn_USCapitalGainNonProperty. The two runs are not
        ' paired line by line, so adding a type to one side does not add anything to the other.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList)
        ' TaxReturn_QuestionScreen, TaxReturn_QuestionScreenCount and TaxReturn_QuestionSet are
        ' cleared here. TaxReturn_ValidQuestionSet sits near the end of the block because of name
        ' order, so searching only this spot would miss it.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList)
        ' The US entries run from here to TaxReturn_USUnemploymentBenefit. Compare them with the
        ' NonUS run above when checking that both sides of a change are listed.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList)
        ' TaxReturn_WebList and TaxReturn_WinScreenList close the TaxReturn block. The types past
        ' this point are the remaining tax families, timesheets and workflow actions, followed by
        ' the user and security group.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList)
        ' TaxSelfEmployment splits its list variants into NonUS and US forms, each with a simple
        ' form, alongside the base type and _CodeGen. That makes six separate lists for one
        ' family, each needing its own line.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList)
        ' TaxStateFiling and TaxUnemploymentBenefit each have a base type with _List and
        ' _SimpleList, but no _CodeGen entry in this method.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList)
        ' Timesheet and Timesheet_List end the data types. TopData_TaxReturn is cleared apart from
        ' the TaxReturn block because its name starts with TopData.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList)
        ' WorkflowAction_SimpleList is the last entry of the name-ordered run; the entries after
        ' it break that order.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheItemList)
        ' The trailing group clears DBUser with its DALSecurity, pending-email, list, options and
        ' SQL server variants, then Permissions, SQLAccess and the two SQLUser lists. They come
        ' last, so an exception from any earlier line leaves every one of them not yet passed to
        ' Clear.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Options.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList)
        ' Permissions and SQLAccess are not DBUser types, but they are cleared in the same
        ' trailing group, after every data list above.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLAccess.CacheItemList)
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList)
        ' The method returns nothing and does not report which lists were cleared. A caller learns
        ' of a failure only through an exception propagating out of one of these calls, and
        ' nothing here undoes the lists already passed to Clear before that point.
        TELRAREL.Common.DAL.Helpers.Extensions.Clear(TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLUser_Missing.CacheItemList)

    End Sub

End Class

End Namespace
