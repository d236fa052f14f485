Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.Overnight
''' <summary>
''' Overnight step that drops the in-memory data-layer caches in one call. The class holds no state
''' of its own. Everything it changes is reached through TELRAREL.Common.Helpers.RENNONOR.
''' </summary>
Public Class CacheExpiry

    ''' <summary>
    ''' Empties each listed cache in turn and raises the menu-count refresh flag. Only the caches
    ''' named here are emptied. A new DataLayer cache that should be dropped overnight needs its own
    ''' line here, or it keeps serving entries loaded before the run. Nothing is reloaded in this
    ''' method; the next requests load the data again.
    ''' </summary>
    Public Shared Sub ExpireProcessRelatedCache()

        ' There is no Try block and no lock around these calls. An exception from any Clear stops
        ' the method at that point and leaves every cache listed after it filled. That includes a
        ' NullReferenceException when a CacheItemList is Nothing. The lists are emptied one at a
        ' time, so until the method returns, code running alongside can see some caches already
        ' empty and others not yet cleared.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.CalendarYear.CacheItemList.Clear()

        ' CalendarYear is the first of 257 Clear calls in this method. Each line reads
        ' RENNONOR.DataLayer again and keeps nothing in a local. So if a member is Nothing, the
        ' method stops on that member's own line, after every line above it has already run.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear()

        ' Each export-log cache is cleared right before its _EmailNotificationList companion. The
        ' same holds for CCHTaxReturnExportLog on the lines below. For each pair, only a single
        ' call separates the moment the first is emptied from the moment the second is.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear()

        ' The Client caches are cleared as one run of eight calls through Client_TeamMemberList.
        ' The base cache goes first, then its variants in name order. A new Client_ cache added
        ' inside this run is cleared at the same point in the sequence as its siblings.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear()
        ' DBUser_Internal is the 13th Clear of the 257. DBUser itself is the 238th. A failure
        ' anywhere in the 224 calls between them leaves DBUser_Internal empty and DBUser still
        ' filled after the method has stopped.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Internal.CacheItemList.Clear()

        ' DBUser_Search, DBUser_SimpleList and DBUser_WebEmailVerify continue the early DBUser
        ' group. Moving them into the later DBUser block would change which user caches stay
        ' filled when an exception stops the run partway.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear()

        ' EngagementLetter_IsTermsEmailRequired is the only EngagementLetter cache in the list.
        ' Any other EngagementLetter cache needs its own line here to be dropped.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear()

        ' The three EventLog caches are cleared back to back. Their neighbours with related names
        ' are cleared much later: CCHClientExportLog comes near the top and
        ' TaxYear_CCHTaxReturnImport near the end. A reader running during the method can find one
        ' of these emptied while the others still hold entries.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.EventLog_CCHClientExport.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.EventLog_CCHTaxReturnExport.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.EventLog_CCHTaxReturnImport.CacheItemList.Clear()
        ' FileRef_OrphanList is the only FileRef cache cleared in this method.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.FileRef_OrphanList.CacheItemList.Clear()

        ' LegacyProject is cleared two calls ahead of LegacyProject_List, so during the run the
        ' base cache is empty slightly before its list.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear()

        ' The Project caches come before ProjectEfficiency and ProjectQuality, following the name
        ' order used through most of this method.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear()

        ' The five ProjectEfficiency caches, ByClientList through ProjectQuality, run as one block
        ' with no blank lines between them. Each is still a separate call, so a failure on any one
        ' of them leaves the later ones in the block filled.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear()
        ' ProjectQuality is cleared before its six variants. The first four variants come ahead of
        ' the menu-count flag and the last two come after it.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()

        ' ProjectQuality_Count is the 34th Clear. Moving this line below the flag, or the flag
        ' above it, changes whether an exception thrown here still leaves IsRefreshMenuCount set
        ' to True.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()
        ' The menu-count flag is set right after the ProjectQuality_Count cache is emptied and
        ' before the remaining caches below. So if a later Clear throws, the menu counts are still
        ' marked for refresh even though some caches further down keep their entries.
        TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount = True

        ' ProjectQuality_List and ProjectQuality_ReportList are the first of the 223 Clear calls
        ' that follow the flag. If any of those 223 throws, the flag is already True while the
        ' caches at and below the failing line keep their old entries.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()

        ' From here the Tax entity groups mostly share one shape. The base cache comes first, then
        ' its _CodeGen cache, then its list and simple-list caches. TaxAlimony splits these into
        ' Paid and Received pairs, each with a list and a simple list.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList.Clear()

        ' TaxCapitalGainProperty is cleared well before TaxReturn_CapitalGainProperty and its
        ' Improvement and RentalPeriod caches. Until the TaxReturn block is reached, those can
        ' still hold entries while this group is already empty.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()

        ' TaxDependentExpense and TaxDependentProvider each follow the four-call pattern: base,
        ' _CodeGen, _List, _SimpleList.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear()

        ' TaxDividend has six caches: the base, _CodeGen, and separate NonUS and US list and
        ' simple-list pairs. A new split of this kind needs a line for each of its list caches, or
        ' one of them survives the run.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear()

        ' The TaxEmployer and TaxEmployment groups each have the four-call shape. They are cleared
        ' one after the other, so for a few calls one group can be empty while the other is still
        ' filled.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear()

        ' TaxExpense is written as eight calls with no blank lines. The base cache comes first,
        ' then FEIE, NonUS and US pairs in name order.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USList.CacheItemList.Clear()
        ' TaxFBAR opens a four-call group here. TaxReturn_FBAR and TaxReturn_FBARAsset are cleared
        ' much later, in the TaxReturn block.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear()

        ' TaxHousehold follows the base, _CodeGen, _List, _SimpleList order. TaxReturn_Household
        ' is cleared later with the other TaxReturn caches.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear()

        ' TaxInterest uses the same six-call NonUS and US split as TaxDividend above.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList.Clear()

        ' TaxIRAContribution is a four-call group. TaxReturn_IRAAccount, cleared later, is a
        ' separate cache and is not touched by these lines.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear()

        ' TaxPayment has no plain _CodeGen cache. Instead, four separately named CodeGen caches
        ' are cleared among its eleven calls down to TaxPayment_USStateSimpleList, and each must
        ' be listed on its own line.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear()
        ' TaxProperty's list cache is _GridList, not _List, so a search for _List alone would miss
        ' it here.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()

        ' TaxPropertyExpense has a _FullList as well as a _List. Both are cleared, three calls
        ' apart.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear()
        ' TaxReturn is cleared before all 95 TaxReturn_ caches that follow. While the method runs,
        ' a reader can find TaxReturn already empty while TaxReturn_WebList, the last of them,
        ' still holds entries.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear()

        ' From TaxReturn_BankAccount to TaxReturn_WebList the calls are written with no blank
        ' lines. That block is 92 Clear calls in name order, so a new TaxReturn_ cache placed by
        ' name lands among them.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Client.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList.Clear()
        ' TaxReturn_FBAR and TaxReturn_FBARAsset are separate from the TaxFBAR group cleared
        ' earlier. Each of them needs its own line.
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
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear()
        ' TaxReturn_List sits in name order in the middle of the block, not straight after
        ' TaxReturn. It is therefore emptied 23 calls after the base cache.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList.Clear()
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
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
        ' TaxReturn_ReadyToSendToCCH is cleared long after Client_ReadyToSendToCCH, the 10th
        ' Clear.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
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
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear()
        ' TaxReturn_WebList closes the TaxReturn block. Once this line returns, every TaxReturn
        ' cache named in this method has been cleared.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear()

        ' TaxSelfEmployment uses the six-call NonUS and US split, like TaxDividend and
        ' TaxInterest.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()

        ' TaxSelfEmploymentExpense has _OtherCodeGen in place of _CodeGen, cleared in name order
        ' among its NonUS and US lists.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear()

        ' TaxSelfEmploymentVehicle continues with _CodeGen and the NonUS and US list pairs,
        ' written with blank lines between them.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear()

        ' TaxStateFiling is a three-call group with no _CodeGen. TaxReturn_StateFiling and
        ' TaxReturn_StateFilingIdentity were already cleared in the TaxReturn block.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear()

        ' TaxUnemploymentBenefit is a three-call group. The TaxReturn_NonUS and TaxReturn_US
        ' unemployment-benefit caches above are separate and are cleared on their own lines.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear()

        ' TaxYear_AddTaxReturnList and TaxYear_CCHTaxReturnImport are the only TaxYear caches
        ' cleared. CalendarYear was handled on the first line.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxYear_CCHTaxReturnImport.CacheItemList.Clear()

        ' Timesheet_List, TopData_TaxReturn and WorkflowAction_SimpleList are the last caches in
        ' the long name-ordered section. The user and configuration blocks come after them.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()

        TELRAREL.Common.Helpers.RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheItemList.Clear()

        ' The user, permission and SQL access caches sit near the end of the list. An exception in
        ' any earlier Clear leaves them holding the entries from before the run. DBUser_Internal,
        ' DBUser_Search, DBUser_SimpleList and DBUser_WebEmailVerify are cleared much further up.
        ' For the length of the run they are already empty while these still hold entries.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
        ' The remaining DBUser caches are cleared here in name order, right after DBUser itself.
        ' They are 11 calls, running through SQLUser_Missing.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Options.CacheItemList.Clear()
        ' DBUser_SQLServerList, SQLAccess and the SQLUser caches are cleared next to the
        ' permission cache. A failure on any of these lines leaves the rest of this block and the
        ' final configuration block filled.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLAccess.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
        ' SQLUser_Missing is the 249th Clear. Only eight calls remain after it.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
        ' Configuration, schedule and error-log caches are emptied last of all. They are the first
        ' to be left filled when any earlier line fails.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.Config.CacheItemList.Clear()
        ' Config_UpdateScript and the DBSchedule caches follow Config. A rerun after a failure
        ' clears every earlier cache again before reaching these lines.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.Config_UpdateScript.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()
        ' WebsiteAction is the 257th and last Clear. The method returns normally only after this
        ' line, and nothing after it resets IsRefreshMenuCount.
        TELRAREL.Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()

    End Sub
End Class
End Namespace
