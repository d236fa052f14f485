' Empties a fixed set of shared caches, each the CacheItemList of one type under
' RENNONOR.DataLayer, and sets RENNONOR.IsRefreshMenuCount to True part way through. A single
' shared method with no arguments and no return value does all the work. It runs in source order
' and has no Try block, so an exception from any Clear stops the method and leaves every list
' after it untouched. Only the lists named in the method are affected, and any other DataLayer
' cache keeps its entries after a call.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Helpers.Extensions
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturn_QualifiedHealthPlan

    ''' <summary>
    ''' Holds no state of its own. Every effect lands on the shared RENNONOR caches and flag, so every
    ''' caller sees the same result. The clears run one by one with no lock taken here, so a read
    ''' made while this runs can find some lists already emptied and others still holding their
    ''' pre-save entries.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' Calls Clear directly on each listed cache without first checking whether that list is
        ''' already empty. Calling it a second time repeats the same clears and sets the flag to
        ''' True again, so repeated calls end in the same state. A cached type added to
        ''' RENNONOR.DataLayer later is not emptied by this method until a line for it is added
        ''' here. Choose the group for that line with care, because its position decides what a
        ''' concurrent reader can see before the line runs.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

            'Address' related to persons/entities, tax returns?
            RENNONOR.DataLayer.Address.CacheItemList.Clear

            'CalendarYear' related to tax returns?
            RENNONOR.DataLayer.CalendarYear.CacheItemList.Clear

            'CCHClientExportLog' related to Client
            RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear

            'CCHClientExportLog_EmailNotificationList' related to Client
            RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear

            'CCHTaxReturnExportLog' related to tax returns
            RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear

            'CCHTaxReturnExportLog_EmailNotificationList' related to tax returns
            RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear

            ' related to any table
            RENNONOR.DataLayer.ChangeLog.CacheItemList.Clear
            ' ChangeLog_List and ChangeLog_ReportList are separate CacheItemLists from ChangeLog,
            ' so each needs its own clear. If either line were dropped, a list or report read
            ' could still return entries cached before the call, even though the single-item
            ' ChangeLog cache was emptied.
            RENNONOR.DataLayer.ChangeLog_List.CacheItemList.Clear
            RENNONOR.DataLayer.ChangeLog_ReportList.CacheItemList.Clear

            ' related to Client
            RENNONOR.DataLayer.Client.CacheItemList.Clear
            ' Client_CCHExport and Client_ReadyToSendToCCH are cleared in this Client group, but
            ' TaxReturn_ReadyToSendToCCH is cleared much later in the TaxReturn run. A concurrent
            ' reader between those two points can find the client-side list empty while the
            ' tax-return one still holds entries from before the call.
            RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear
            RENNONOR.DataLayer.Client_List.CacheItemList.Clear
            ' Client_ProjectEfficienyList is cleared here with the Client caches, apart from the
            ' ProjectEfficiency group further down. Both sets are emptied in one call, but not at
            ' the same moment.
            RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheItemList.Clear
            RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear
            ' Search results are held in their own cache, Client_Search. Once this line has run,
            ' no client search result stored before the call remains in it.
            RENNONOR.DataLayer.Client_Search.CacheItemList.Clear
            RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear
            RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear

            ' related to DBUser
            RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear

            ' The four EngagementLetter caches are the record, the IsTermsEmailRequired entry, the
            ' full list and the simple list, and they are emptied back to back. Once the fourth
            ' line has run, none of them holds an entry from before the call.
            RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear
            RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear
            RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear
            RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear

            ' related to project & tax child tables
            RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear
            ' LegacyProject and LegacyProject_List are emptied just before the Project caches.
            ' Reads that go through either family would otherwise still find entries from before
            ' the call, so both families are cleared in this block.
            RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear
            RENNONOR.DataLayer.Project.CacheItemList.Clear
            RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear
            RENNONOR.DataLayer.Project_ChildList.CacheItemList.Clear
            RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear
            ' Each KPI performance list and its summary variant is a distinct CacheItemList.
            ' Clearing a detail list alone would leave the matching summary from before the call
            ' in place, so every summary gets its own line.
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

            ' related to ProjectEfficiency
            RENNONOR.DataLayer.ProjectEfficiency.CacheItemList.Clear
            ' ProjectEfficiency is cached as the record, a plain list and four grouped views: by
            ' client, by project, by team member and team member performance. Each view is cleared
            ' separately because each has its own cache.
            RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear
            RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear
            RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear
            RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear
            RENNONOR.DataLayer.ProjectEfficiency_TeamMemberPerformanceList.CacheItemList.Clear

            ' related to ProjectQuality
            RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear
            RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear
            RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear
            RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear
            ' ProjectQuality_Count is cleared just before RENNONOR.IsRefreshMenuCount is set to
            ' True. That assignment is the only step in the method that is not a Clear call.
            ' Because it sits inside the ProjectQuality group, a concurrent reader can see the
            ' flag True while ProjectQuality_List, ProjectQuality_ReportList and
            ' ProjectQuality_ToDoList still hold entries.
            RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear
            ' Example: the ProjectQuality group has eight clears, five before this assignment and
            ' three after it. If any clear before this point throws, the flag keeps its previous
            ' value. If the ProjectQuality_List clear throws, the flag is already True, but that
            ' list and the two after it keep their entries. Nothing in this method sets the flag
            ' back to False.
            RENNONOR.IsRefreshMenuCount = True
            RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear
            RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear
            RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear

            ' related to TaxAdvanceChildTaxCredit & TaxReturn
            RENNONOR.DataLayer.TaxAdvanceChildTaxCredit.CacheItemList.Clear
            ' The TaxAdvanceChildTaxCredit caches and TaxReturn_AdvanceChildTaxCredit in the
            ' TaxReturn run are separate lists. Both are cleared in one call but far apart, so in
            ' between one can be empty while the other still holds entries from before the call.
            ' The same spacing applies to most of the Tax-prefixed groups and their TaxReturn_
            ' counterparts.
            RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxAdvanceChildTaxCredit_SimpleList.CacheItemList.Clear

            ' related to TaxAlimony & TaxReturn
            RENNONOR.DataLayer.TaxAlimony.CacheItemList.Clear
            ' In most Tax groups a _CodeGen cache is cleared alongside the record and its lists,
            ' each as its own CacheItemList. Some groups have no such line, for example
            ' TaxAdvanceChildTaxCredit, TaxCompany, TaxPFIC and TaxStateFiling.
            RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList.Clear
            ' Alimony is cached as separate Paid and Received lists, each with a simple variant,
            ' so four lines are needed. Clearing only the paid side would leave received-alimony
            ' lists from before the call.
            RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList.Clear

            ' related to TaxCapitalGain & TaxReturn
            RENNONOR.DataLayer.TaxCapitalGain.CacheItemList.Clear
            RENNONOR.DataLayer.TaxCapitalGain_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxCapitalGain_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxCapitalGain_SimpleList.CacheItemList.Clear

            ' related to TaxCapitalGainProperty & TaxReturn
            RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear
            ' TaxCapitalGainProperty and TaxCapitalGain are separate groups with separate caches.
            ' The property improvement and rental period caches after this group are cleared in
            ' groups of their own.
            RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear

            ' related to TaxCapitalGainPropertyImprovement & TaxReturn
            RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList.Clear
            RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList.Clear

            ' related to TaxCapitalGainPropertyRentalPeriod & TaxReturn
            RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheItemList.Clear
            RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItemList.Clear

            ' related to TaxCharityContribution & TaxReturn
            RENNONOR.DataLayer.TaxCharityContribution.CacheItemList.Clear
            RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList.Clear

            ' related to TaxCompany & TaxReturn
            RENNONOR.DataLayer.TaxCompany.CacheItemList.Clear
            RENNONOR.DataLayer.TaxCompany_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxCompany_SimpleList.CacheItemList.Clear

            ' related to TaxDependent & TaxReturn
            RENNONOR.DataLayer.TaxDependent.CacheItemList.Clear
            RENNONOR.DataLayer.TaxDependent_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxDependent_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxDependent_SimpleList.CacheItemList.Clear

            ' related to TaxDependentExpense & TaxReturn
            RENNONOR.DataLayer.TaxDependentExpense.CacheItemList.Clear
            RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList.Clear

            ' related to TaxDependentProvider & TaxReturn
            RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear
            RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear

            ' related to TaxDividend & TaxReturn
            RENNONOR.DataLayer.TaxDividend.CacheItemList.Clear
            RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList.Clear
            ' Dividend lists are split into US and NonUS, and each has a simple variant. The same
            ' split appears for interest, stock options, self-employment, self-employment expenses
            ' and vehicles, and each split list has its own line.
            RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxDividend_USList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear

            ' related to TaxEmployer & TaxReturn
            RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear
            RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear

            ' related to TaxEmployment & TaxReturn
            RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear
            RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear

            ' related to TaxEmploymentStockOption & TaxReturn
            RENNONOR.DataLayer.TaxEmploymentStockOption.CacheItemList.Clear
            RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxEmploymentStockOption_USList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList.Clear

            ' related to TaxExpense & TaxReturn
            RENNONOR.DataLayer.TaxExpense.CacheItemList.Clear
            ' TaxExpense has three splits, FEIE, NonUS and US, each with a list and a simple list,
            ' and no _CodeGen line. Emptying one split does not touch the other two.
            RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxExpense_USList.CacheItemList.Clear

            ' related to TaxFBAR & TaxReturn
            RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear
            RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear

            ' related to TaxGift & TaxReturn
            RENNONOR.DataLayer.TaxGift.CacheItemList.Clear
            RENNONOR.DataLayer.TaxGift_CodeGen.CacheItemList.Clear
            ' Gift lists are split three ways: from a company, from a person and to a person, each
            ' with a simple variant. The group also has TaxGift_TSJTypeCodeGen. TSJType_Usage is
            ' cleared at the very end of the method, so both TSJType-named caches are emptied in
            ' the same call.
            RENNONOR.DataLayer.TaxGift_FromCorpList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxGift_FromCorpSimpleList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxGift_FromPersonList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxGift_FromPersonSimpleList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxGift_ToPersonList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxGift_ToPersonSimpleList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList.Clear

            ' related to TaxHomeHistory & TaxReturn
            RENNONOR.DataLayer.TaxHomeHistory.CacheItemList.Clear
            RENNONOR.DataLayer.TaxHomeHistory_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxHomeHistory_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxHomeHistory_SimpleList.CacheItemList.Clear

            ' related to TaxHousehold & TaxReturn
            RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear
            RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear

            ' related to TaxInterest & TaxReturn
            RENNONOR.DataLayer.TaxInterest.CacheItemList.Clear
            RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxInterest_USList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList.Clear

            ' related to TaxIRAContribution & TaxReturn
            RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear
            RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear

            ' related to TaxPayment & TaxReturn
            RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear
            ' TaxPayment has no plain _CodeGen line. Instead it has four named code-gen caches: US
            ' estimate, US extension, US state prior-year balance and US state refund. These are
            ' mixed with the IRS, NonUS and US state lists and their simple variants.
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

            ' related to TaxPFIC & TaxReturn
            RENNONOR.DataLayer.TaxPFIC.CacheItemList.Clear
            RENNONOR.DataLayer.TaxPFIC_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList.Clear

            ' related to TaxPFICSale & TaxReturn
            RENNONOR.DataLayer.TaxPFICSale.CacheItemList.Clear
            RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList.Clear

            ' related to TaxProperty & TaxReturn
            RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear
            RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear
            ' TaxProperty uses a GridList in place of a plain _List, and TaxPropertyExpense below
            ' has a FullList and a List but no SimpleList. The names differ from group to group,
            ' so each line has to match the DataLayer member exactly.
            RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear

            ' related to TaxPropertyExpense & TaxReturn
            RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear
            RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear

            ' related to TaxPropertyImprovement & TaxReturn
            RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList.Clear
            RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList.Clear

            ' related to TaxReturn
            RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear
            ' The TaxReturn run is the longest block of clears, one per cached section. A section
            ' with its own cache added to the tax return needs its own line here. Several of these
            ' caches overlap with a Tax-prefixed group cleared elsewhere, for example
            ' TaxReturn_Dependent and TaxDependent, and both are emptied in one call.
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
            ' TaxReturn_IRSConsent1 and TaxReturn_IRSConsent2 are separate caches and each is
            ' cleared. TaxReturn_IsConsentEmailRequired and TaxReturn_TermsConsent, cleared
            ' further on, are separate caches as well.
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
            ' The class sits in the TaxReturn_QualifiedHealthPlan namespace, but the method clears
            ' caches for every listed type, not just this one. This is the only line that names
            ' QualifiedHealthPlan.
            RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear
            RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear
            ' TaxReturn_QuestionScreenCount is a separate cache from TaxReturn_QuestionScreen.
            ' Clearing only the screen cache would leave the count from before the call in place.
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

            ' related to TaxReturnFile
            RENNONOR.DataLayer.TaxReturnFile.CacheItemList.Clear

            ' related to TaxSelfEmployment & TaxReturn
            RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear
            RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear

            ' related to TaxSelfEmploymentExpense & TaxReturn
            RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList.Clear
            RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList.Clear
            ' Among the self-employment expense caches, TaxSelfEmploymentExpense_OtherCodeGen is
            ' the only code-gen entry. The rest of that group is the record and its US and NonUS
            ' lists.
            RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList.Clear

            ' related to TaxSelfEmploymentVehicle & TaxReturn
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear
            RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear

            ' related to TaxStateFiling & TaxReturn
            RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear
            ' TaxStateFiling and its lists are separate from TaxReturn_StateFiling and
            ' TaxReturn_StateFilingIdentity, which are cleared earlier in the TaxReturn run. All
            ' three families must be emptied for no state-filing entry from before the call to
            ' remain.
            RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear

            ' related to TaxTrip & TaxReturn
            RENNONOR.DataLayer.TaxTrip.CacheItemList.Clear
            ' TaxTrip is cleared as the record, a _CodeGen cache and a plain list, with no
            ' SimpleList line.
            RENNONOR.DataLayer.TaxTrip_CodeGen.CacheItemList.Clear
            RENNONOR.DataLayer.TaxTrip_List.CacheItemList.Clear

            ' related to TaxUnemploymentBenefit & TaxReturn
            RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear
            ' TaxUnemploymentBenefit is cleared as the record, list and simple list.
            ' TaxReturn_NonUSUnemploymentBenefit and TaxReturn_USUnemploymentBenefit are separate
            ' caches emptied in the TaxReturn run.
            RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear
            RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear

            ' not related to any table (UI support?)
            RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList.Clear

            ' related to Timesheet
            RENNONOR.DataLayer.Timesheet.CacheItemList.Clear
            ' The timesheet caches are emptied in the same call as the tax-return caches, so each
            ' call also drops cached timesheet entries and lists. TopData_TaxReturn and
            ' TSJType_Usage come after them as the last caches emptied. During the call, a reader
            ' can find those two still populated while the lists above are already empty.
            RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear

            ' related to TaxReturn
            RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear

            ' related to TaxReturn & TSJType
            RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear

        End Sub
    End Class

End Namespace
