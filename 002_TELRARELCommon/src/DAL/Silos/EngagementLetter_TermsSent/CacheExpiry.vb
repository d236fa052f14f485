' Empties a large set of in-memory cache lists reached under
' TELRAREL.Common.Helpers.RENNONOR.DataLayer in one call. The lists cover calendar years, clients,
' export and event logs, engagement letters, projects, tax records, tax-return sections, users,
' permissions, SQL access, configuration, scheduling, error-log and website-action data. The
' single public method runs every Clear in a fixed written sequence, and the only branch is a
' compile-time switch. Part way through, it also raises RENNONOR.IsRefreshMenuCount. Callers need
' nothing set up first and get no return value; the only shared state touched is those lists and
' that flag.
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.EngagementLetter_TermsSent

    ''' <summary>
    ''' Holds no instance state and exposes only a shared method, so callers invoke
    ''' CacheExpiry.ExpireProcessRelatedCache() without creating an object; everything it changes
    ''' lives on RENNONOR.
    ''' </summary>
    Public Class CacheExpiry

#Region " Events "

        ''' <summary>
        ''' Clears the lists one after another in the order written. There is no Try block, so if
        ''' one Clear throws, or a CacheItemList is Nothing and raises NullReferenceException, the
        ''' exception leaves the method at once. Every list below the failing line then keeps its
        ''' entries. The same order decides the flag: a failure at or before the
        ''' ProjectQuality_Count clear leaves IsRefreshMenuCount untouched.
        ''' </summary>
        Public Shared Sub ExpireProcessRelatedCache()
#If kCachingOff = False Then    'Use constant for UAT testing purposes (to test CacheExpiry)

            ' The whole body sits inside #If kCachingOff = False, which is settled at compile
            ' time. With kCachingOff defined as True, the method compiles to an empty Sub: no list
            ' is cleared and the flag is not set. With it False, or not defined at all, every line
            ' down to #End If is compiled in. An undefined constant is Nothing, which compares
            ' equal to False. The Call keyword is optional in Visual Basic and changes nothing
            ' here.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.CalendarYear.CacheItemList.Clear()
            ' The export-log caches come in pairs, each log list with its _EmailNotificationList,
            ' for both the client log and the tax-return log. Both halves of each pair are emptied
            ' in the same call, so neither is left holding entries while the other is cleared.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear()
            ' Client and its variants are cleared consecutively: CCH export, list, ready-to-send,
            ' search, reminder and team-member. A Client_ cache that has no line in this sequence
            ' is not emptied by this method.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear()
            ' ClientPrice_PrevYear is cleared alongside the current ClientPrice caches, so one
            ' call here empties the previous-year cache as well as the current ones.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientPrice_PrevYear.CacheItemList.Clear()
            ' These four DBUser caches are cleared in the first block. The other DBUser caches are
            ' cleared in the second block further down: the base one, _DALSecurity, the three
            ' pending-email checks, _List, _Options and _SQLServerList. Both blocks run in the
            ' same call, so the split affects only the order, not which lists end up empty.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Internal.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear()
            ' All four EngagementLetter caches, including _IsTermsEmailRequired, are emptied in
            ' this run of lines. The check cache and the list forms are distinct members, so each
            ' needs its own Clear.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear()
            ' The three EventLog caches cover client export, tax-return export and tax-return
            ' import. Each has its own list and all three are cleared, separately from the
            ' export-log caches above.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.EventLog_CCHClientExport.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.EventLog_CCHTaxReturnExport.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.EventLog_CCHTaxReturnImport.CacheItemList.Clear()
            ' FileRef_OrphanList is the only FileRef cache this method touches.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
            ' LegacyProject and LegacyProject_List are separate members from the Project_ caches
            ' that follow. Clearing one group does not empty the other, which is why each appears
            ' on its own line.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear()
            ' Only two Project_ caches are emptied here: the at-risk list and the current simple
            ' list. The efficiency and quality caches after them are separate members.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_CurrentSimpleList.CacheItemList.Clear()
            ' Each ProjectEfficiency breakdown is cleared, by client, by project and by team
            ' member, plus the overall list. All four views are emptied in the same call, so none
            ' keeps entries computed before the others were dropped.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByClientList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByProjectList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_ByTeamMemberList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectEfficiency_List.CacheItemList.Clear()
            ' The ProjectQuality caches are cleared in sequence. The flag update sits between
            ' _Count and _List, so the caches before that point are already empty when the flag is
            ' raised.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByAssessorList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheItemList.Clear()
            ' ProjectQuality_Count is cleared immediately before IsRefreshMenuCount is raised on
            ' the next line. Any change that moves one of these two lines should consider the
            ' other.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()
            ' Setting IsRefreshMenuCount to True is the only statement in the method that is not a
            ' Clear. It runs on every compiled-in call, and this method never sets it back to
            ' False. Because it sits in the middle, an exception from any of the 40 clears above
            ' stops it from being set. A failure in the lines below happens after it is already
            ' True.
            TELRAREL.Common.Helpers.RENNONOR.IsRefreshMenuCount = True
            ' Clearing resumes with the remaining ProjectQuality caches. From here on the flag is
            ' already True, even if a later Clear throws and stops the method.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheItemList.Clear()
            ' The tax families from here mostly follow one layout: a base cache, often a _CodeGen
            ' cache, and one or more _List / _SimpleList pairs, cleared back to back. TaxAlimony
            ' splits its lists into Paid and Received pairs, and all six of its caches are emptied
            ' in this run.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList.Clear()
            ' TaxCapitalGainProperty, TaxDependentExpense and TaxDependentProvider each clear
            ' exactly four caches: base, _CodeGen, _List and _SimpleList. That is twelve lines in
            ' all, down to TaxDependentProvider_SimpleList.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear()
            ' TaxDividend splits its lists into NonUS and US pairs. Both pairs plus the base and
            ' _CodeGen caches are cleared, six caches in all.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear()
            ' TaxEmployer and TaxEmployment each use the four-cache layout of base, _CodeGen,
            ' _List and _SimpleList. All eight caches are emptied in turn.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear()
            ' TaxExpense has no _CodeGen cache in this sequence. It clears its base cache plus
            ' three list-and-expense-simple-list pairs, FEIE, NonUS and US, seven caches in all.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_FEIEList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_NonUSList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxExpense_USList.CacheItemList.Clear()
            ' TaxFBAR and TaxHousehold each follow the four-cache layout. Both families are fully
            ' emptied before the interest caches start.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear()
            ' TaxInterest mirrors TaxDividend: base, _CodeGen, a NonUS pair and a US pair, six
            ' caches in all.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList.Clear()
            ' TaxIRAContribution uses the four-cache layout, and all four of its caches are
            ' cleared.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear()
            ' TaxPayment has its own layout: IRS, NonUS and USState list pairs plus four separate
            ' ..._CodeGen caches. All eleven entries from here to TaxPayment_USStateSimpleList are
            ' cleared. Omitting any one would leave that cache populated while the rest of the
            ' family is empty.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear()
            ' TaxProperty uses _GridList rather than _List, and TaxPropertyExpense has both
            ' _FullList and _List. All eight entries of the two families are cleared.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear()
            ' TaxReturn and its per-section caches form the longest run, from TaxReturn down to
            ' TaxReturn_WebList. The suffixes are in roughly alphabetical order. Nothing in this
            ' method makes one clear depend on another, so a new TaxReturn_ section can take its
            ' alphabetical place without changing the result.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Client.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear()
            ' TaxReturn_DataSubmissionReport and TaxReturn_DataSubmissionReportRequired are
            ' separate caches, and both are cleared.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear()
            ' TaxReturn_FATCAAsset, TaxReturn_FBAR and TaxReturn_FBARAsset are three separate
            ' caches. Clearing the TaxFBAR family above does not empty these, so each has its own
            ' line.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Health.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Household.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear()
            ' TaxReturn_IRSConsent1 and TaxReturn_IRSConsent2 are distinct caches, and both are
            ' emptied.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear()
            ' The TaxReturn_Is... caches are cleared along with the data sections, so these yes/no
            ' lookups are emptied in the same call as the records they sit beside.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList.Clear()
            ' The NonUS sections run from here to TaxReturn_NonUSUnemploymentBenefit, and the US
            ' sections start at TaxReturn_USCapitalGainNonProperty. The two sets do not pair line
            ' by line: NonUS has _Fund, _Trust and _PrivatePension, while US has _Retirement,
            ' _StudentLoan and _Travel.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear()
            ' TaxReturn_QuestionScreenCount and TaxReturn_ReadyToSendToCCH are cleared in the same
            ' run as the data sections rather than separately. Neither survives a call that
            ' empties the sections.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear()
            ' The search, simple and start caches for TaxReturn are cleared here. These are
            ' separate from TaxReturn_List above, so emptying that list does not cover them.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear()
            ' TaxReturn_WebList ends the TaxReturn run. Every TaxReturn_ cache in this method is
            ' empty once this line returns.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear()
            ' TaxSelfEmployment and its Expense and Vehicle families each split their lists into
            ' NonUS and US pairs, six caches per family. The expense family uses _OtherCodeGen
            ' where the others use a plain _CodeGen.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear()
            ' TaxStateFiling and TaxUnemploymentBenefit each clear a base cache, _List and
            ' _SimpleList, and have no _CodeGen cache in this sequence.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear()
            ' The TaxYear, Timesheet, TopData and WorkflowAction caches close the first block.
            ' Each is cleared once, with no companion list here.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxYear_CCHTaxReturnImport.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheItemList.Clear()

            ' The second block clears the user, security, SQL, configuration, scheduler, error-log
            ' and website-action caches. It runs inside the same #If and straight after the first
            ' block, so an exception anywhere above leaves all of these caches holding their
            ' entries.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_DALSecurity.CacheItemList.Clear()
            ' The three DBUser_Is...Pending caches are separate members. All three are cleared
            ' next to the other DBUser caches.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsAllPasswordResetEmailPending.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsTwoFactorAuthenticatorEmailPending.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_IsVerifyEmailPending.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Options.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_SQLServerList.CacheItemList.Clear()
            ' Permissions is cleared here, followed by SQLAccess and the two SQLUser caches. All
            ' four are emptied in the same call as the user caches above.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.Permissions.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLAccess.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLUser_Invalid.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.SQLUser_Missing.CacheItemList.Clear()
            ' Config and Config_UpdateScript are both emptied here.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.Config.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.Config_UpdateScript.CacheItemList.Clear()
            ' DBSchedule, DBScheduleJob and DBScheduler_List are three distinct caches, and each
            ' is cleared in turn.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBScheduler_List.CacheItemList.Clear()
            ' The SQL-timeout alert-text cache and the SQL-timeout list cache are cleared as a
            ' pair.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()
            ' WebsiteAction is the last clear. Once it returns, every list named in the method has
            ' been emptied and the Sub ends without a return value.
            Call TELRAREL.Common.Helpers.RENNONOR.DataLayer.WebsiteAction.CacheItemList.Clear()
#End If
        End Sub

#End Region

    End Class

End Namespace
