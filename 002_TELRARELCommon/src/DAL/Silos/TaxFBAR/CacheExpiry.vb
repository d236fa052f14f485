Imports TELRAREL.Common.DAL.Helpers.Extensions

Namespace DAL.Silos.TaxFBAR

    ''' <summary>
    ''' Holds two Shared subs and no fields, so callers invoke CacheExpiry.ExpireSaveRelatedCache or
    ''' CacheExpiry.ExpireDeleteRelatedCache directly, without creating an instance. Neither sub
    ''' takes arguments or returns a value, and a call always empties the full list of caches it
    ''' names.
    ''' </summary>
    Public Class CacheExpiry

        ''' <summary>
        ''' Empties every listed cache outright, 197 in all. No key or filter is passed, so cached
        ''' entries for every client and every tax return are dropped, not just those tied to the
        ''' record that was saved. Until a cache is filled again, the next read of that type goes
        ''' back to the data source. Nothing here catches an exception. If one Clear throws, the sub
        ''' stops at that line, every cache listed after it keeps its entries, and the exception
        ''' passes to whoever called this method.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' The first 16 entries, Address through LegacyProject_List, fall outside the Tax*
            ' naming. They are cleared as well, so none of them keeps entries from before the
            ' save.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Address.CacheItemList.Clear
            ' Each statement is a standalone call. It takes nothing from the line before and hands
            ' nothing to the next. Reordering the lines would still clear the same set. It would,
            ' however, change which caches stay full when a Clear throws partway, and it would
            ' break the one-to-one match with ExpireDeleteRelatedCache that lets the two subs be
            ' compared line by line.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear
            ' Each export log appears twice: once under its own name and once with an
            ' _EmailNotificationList suffix. The two are separate lines reaching separate
            ' CacheItemList members, and nothing here empties a notification list by clearing its
            ' log. A new log type with its own notification variant therefore needs both lines
            ' here and in the delete sub.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear
            ' The seven Client entries run from here to Client_TeamMemberList, entries 6 to 12 of
            ' 197. Client_ReadyToSendToCCH, entry 9, has a TaxReturn_ReadyToSendToCCH counterpart
            ' at entry 154. They are separate caches, each with its own line, and are emptied 145
            ' statements apart.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear
            ' DBUser_WebEmailVerify and EngagementLetter_IsTermsEmailRequired are emptied on every
            ' call as well. No argument narrows the sub, so both are dropped whether or not
            ' anything they hold depends on the saved row. Their next reads go back to the data
            ' source to refill them.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear
            ' LegacyProject and LegacyProject_List, entries 15 and 16, close the run of non-Tax
            ' names at the top. A new name that sorts after LegacyProject_List and before
            ' TaxCapitalGainProperty belongs at this point, in both subs.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear
            ' From here to TaxPropertyImprovement_SimpleList there are 67 entries. Most Tax* types
            ' appear with some mix of _CodeGen, _List, _SimpleList or other suffixed variants.
            ' Each variant is a cache of its own, so every one needs its own line, and leaving one
            ' out lets that variant keep serving what it held before the save.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear
            ' TaxCapitalGainProperty_CodeGen and its sibling variants sort ahead of
            ' TaxCapitalGainPropertyImprovement because the order compares lowercase text. There
            ' the underscore (code 95) comes before i (code 105). An ordinal, case-sensitive
            ' comparison would put capital I (code 73) first and move the Improvement entries
            ' above these. A sort tool left on ordinal order would therefore reshuffle this block.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear
            ' TaxCapitalGainPropertyImprovement is listed with _List and _SimpleList but no
            ' _CodeGen, so it has three entries where its base type has four. The suffix sets
            ' differ from type to type across this block. When adding a type, list the variants
            ' that type itself has rather than copying a neighbour's set.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList.Clear
            ' TaxCapitalGainPropertyRentalPeriod also appears three times, at entries 24 to 26.
            ' The three TaxCapitalGainProperty base names together take ten lines, entries 17 to
            ' 26, and each of the ten has to be named for its cache to be emptied.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItemList.Clear
            ' From TaxCharityContribution through TaxEmployment, each base type has the full set
            ' of base, _CodeGen, _List and _SimpleList, sixteen lines in all. TaxFBAR,
            ' TaxHousehold and TaxIRAContribution below follow the same four-line pattern.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear
            ' TaxEmployer sorts before TaxEmployment because the two names first differ at the
            ' seventh letter of employer and employment, where e comes before m. These eight lines
            ' are entries 35 to 42 and end the first 26 Tax* entries before the TaxFBAR group.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear
            ' TaxFBAR, TaxFBAR_CodeGen, TaxFBAR_List and TaxFBAR_SimpleList each have their own
            ' CacheItemList. Clearing only TaxFBAR would leave the other three returning whatever
            ' they held before the save.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear
            ' As a worked case, TaxFBAR is entry 43. If its Clear throws, the 42 entries before it
            ' are already empty. The 154 after it, including this line and TaxReturn_FBAR and
            ' TaxReturn_FBARAsset at entries 103 and 104, keep their entries until something else
            ' clears them.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear
            ' TaxHousehold's four entries, 47 to 50, are separate from TaxReturn_Household, entry
            ' 111, in the TaxReturn group. Each is named on its own line, and one does not stand
            ' in for the other here.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear
            ' TaxIRAContribution's four entries, 51 to 54, end the run of four-variant types.
            ' TaxReturn_IRAAccount, entry 115, is a different name and gets its own line further
            ' down.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear
            ' TaxPayment has eleven entries here: the base type plus ten IRS, NonUS, USState,
            ' estimate and extension variants. All eleven must be listed for none of them to keep
            ' entries from before the save.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear
            ' Within the eleven TaxPayment entries, 55 to 65, the CodeGen names are not grouped
            ' together. They fall wherever their full names sort, so USEstimateCodeGen and
            ' USExtensionCodeGen sit between NonUSSimpleList and USStateList, and two more CodeGen
            ' names sit inside the USState entries.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear
            ' TaxPayment_USEstimateCodeGen and three other TaxPayment names end in CodeGen with no
            ' underscore before it, unlike the _CodeGen variants elsewhere. A search for the text
            ' _CodeGen misses these four, so search for CodeGen alone when checking which CodeGen
            ' variants are cleared.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear
            ' TaxPFIC follows TaxPayment only because the order ignores case. In lowercase, pa (a
            ' is 97) comes before pf (f is 102). An ordinal comparison of the original text would
            ' put capital F (70) ahead of lowercase a (97) and move the six TaxPFIC and
            ' TaxPFICSale lines above TaxPayment.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList.Clear
            ' TaxPFICSale is a separate base type from TaxPFIC, with its own three entries, 69 to
            ' 71. TaxReturn_PFIC and TaxReturn_PFICSale further down are two more caches, so the
            ' PFIC names take eight lines across the two groups.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList.Clear
            ' TaxProperty is listed with _CodeGen, _GridList and _SimpleList but no plain _List.
            ' GridList sorts between CodeGen and SimpleList because g falls between c and s.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear
            ' TaxPropertyExpense has both _FullList and _List but no _SimpleList. It is the only
            ' base in the list with a FullList entry. FullList precedes List because f sorts
            ' before l.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear
            ' TaxPropertyImprovement, with all four variants, is distinct from
            ' TaxCapitalGainPropertyImprovement above and TaxReturn_PropertyImprovement below. All
            ' three share the Improvement ending, and each is cleared on its own line. This line
            ' starts the last four Tax* entries before the TaxReturn group, entries 80 to 83.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList.Clear
            ' The TaxReturn group runs to TaxReturn_WinScreenList, 100 entries in all, more than
            ' half of the 197. Each TaxReturn_ type holds its own cache, so removing any line here
            ' lets that one keep entries from before the save while the rest are refilled.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear
            ' TaxReturn itself is entry 84 and TaxReturn_WinScreenList is entry 183. Every name
            ' between them begins with TaxReturn_, so a new TaxReturn_ cache goes into this range
            ' at its alphabetical place. For example, a name like TaxReturn_Pension would fall
            ' after TaxReturn_OtherInfo and before TaxReturn_PFIC, because pe sorts before pf.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList.Clear
            ' The three TaxReturn_CapitalGainProperty entries carry the same endings as the three
            ' TaxCapitalGainProperty base names cleared earlier. Both sets are emptied, each name
            ' on its own line.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear
            ' TaxReturn_Client, entry 93, is separate from the seven Client entries at the top of
            ' the list and is named here in its own right.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Client.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear
            ' TaxReturn_DataSubmissionReportRequired follows TaxReturn_DataSubmissionReport
            ' because a name that is a prefix of another sorts first. The same rule puts
            ' TaxReturn_QuestionScreen before TaxReturn_QuestionScreenCount and
            ' TaxReturn_StateFiling before TaxReturn_StateFilingIdentity.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList.Clear
            ' TaxReturn_FBAR and TaxReturn_FBARAsset are separate caches from the TaxFBAR group
            ' above. Clearing that group does not reach them, so they need their own lines here.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear
            ' TaxReturn_FEIE and TaxReturn_FEIEExpense, entries 105 and 106, follow the FBAR pair
            ' because fe sorts after fb.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Health.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Household.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear
            ' TaxReturn_IRSConsent1 and TaxReturn_IRSConsent2 are two caches that differ only in
            ' their last digit. The 1 sorts before the 2, and each has its own line.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear
            ' TaxReturn_IsConfirmNotification and TaxReturn_IsConsentEmailRequired follow
            ' TaxReturn_ISA because, in lowercase, isa comes before isc.
            ' TaxReturn_IRSStimulusPayment precedes all three because r comes before s.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList.Clear
            ' The 17 TaxReturn_NonUS entries, 127 to 143, and the 17 TaxReturn_US entries, 163 to
            ' 179, match in number but not name for name. TaxReturn_NonUSCompany, for one, has no
            ' TaxReturn_US counterpart in this list, and TaxReturn_USStudentLoan has no NonUS one.
            ' Check each side separately when adding a name.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList.Clear
            ' TaxReturn_PFIC and TaxReturn_PFICSale, entries 145 and 146, sit between
            ' TaxReturn_OtherInfo and the TaxReturn_Property entries because pf sorts before pr.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear
            ' TaxReturn_PropertyExpense, TaxReturn_PropertyImprovement and
            ' TaxReturn_PropertyIncome are cleared in addition to the TaxPropertyExpense and
            ' TaxPropertyImprovement groups above. Improvement precedes Income because, after the
            ' shared i, m comes before n.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear
            ' TaxReturn_QuestionScreen, TaxReturn_QuestionScreenCount and TaxReturn_QuestionSet
            ' are adjacent, entries 151 to 153. TaxReturn_ValidQuestionSet, entry 180, sorts under
            ' V near the end of the group. A search on QuestionSet finds both, while scanning only
            ' the Q names misses the second.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear
            ' TaxReturn_Search, entry 156, is a different cache from Client_Search at entry 10,
            ' and each is cleared on its own line.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheItemList.Clear
            ' TaxReturn_StateFiling and TaxReturn_StateFilingIdentity are separate from the three
            ' TaxStateFiling entries that follow the TaxReturn group.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear
            ' TaxReturn_WebList and TaxReturn_WinScreenList close the TaxReturn group at entries
            ' 182 and 183, with we sorting before wi.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear
            ' These 12 entries cover TaxSelfEmployment, TaxStateFiling and TaxUnemploymentBenefit
            ' with their variants. They come after the TaxReturn group only because of the
            ' alphabetical order.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear
            ' The six TaxSelfEmployment entries, 184 to 189, are distinct from
            ' TaxReturn_NonUSSelfEmployment and TaxReturn_USSelfEmployment and their Expense and
            ' Vehicle variants in the group above. Both sets are cleared, each name on its own
            ' line.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear
            ' TaxStateFiling is listed with _List and _SimpleList but no _CodeGen, entries 190 to
            ' 192.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear
            ' TaxUnemploymentBenefit's three entries, 193 to 195, are the last Tax* names.
            ' TaxReturn_NonUSUnemploymentBenefit and TaxReturn_USUnemploymentBenefit above are
            ' separate caches with their own lines.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear
            ' The list is in case-insensitive alphabetical order, which is why TopData_TaxReturn
            ' and TSJType_Usage come after every Tax* entry. Keep new entries in that order so
            ' this sub and ExpireDeleteRelatedCache can be compared line by line. These two sit
            ' last, so an exception anywhere earlier leaves them uncleared.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear
            ' Under an ordinal comparison, capital S (83) sorts before lowercase o (111), which
            ' would move this name ahead of TopData_TaxReturn. Once this line returns, all 197
            ' Clear calls have completed. The sub returns nothing, so a caller learns that the
            ' whole list was emptied only from the call coming back without an exception.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear
        End Sub

        ''' <summary>
        ''' Clears the same 197 caches, in the same order, as ExpireSaveRelatedCache, so deleting an
        ''' FBAR entry drops exactly what saving one does. A type added to only one of the two subs
        ''' would be cleared after one kind of change and left holding its entries after the other.
        ''' The same no-key, no-catch behaviour applies: an exception stops the sequence and leaves
        ''' every later cache untouched.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            ' The same 16 entries, Address through LegacyProject_List, that ExpireSaveRelatedCache
            ' clears first. They are emptied here as well, so none of them keeps entries from
            ' before the delete.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Address.CacheItemList.Clear
            ' As in the save sub, each statement here stands alone, and no lock or SyncLock is
            ' taken. Another thread reading while this runs can therefore find the early caches
            ' already empty and the later ones still holding what was read before the delete.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear
            ' The seven Client entries, 6 to 12, are dropped after a delete too. No key is passed,
            ' so every client's cached lists and searches are emptied, not only those that held
            ' the removed entry.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear
            ' DBUser_WebEmailVerify and EngagementLetter_IsTermsEmailRequired, entries 13 and 14,
            ' are cleared here exactly as in the save sub. Dropping them from only one of the two
            ' subs would make them disagree.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear
            ' TaxCapitalGainProperty starts the 67-entry Tax* block at entry 17, the same place it
            ' holds in ExpireSaveRelatedCache. Both subs keep one statement per line in the same
            ' order, so a side-by-side diff of the two bodies should show no differences. Any
            ' difference that does appear marks a cache expired by one kind of change and not the
            ' other.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItemList.Clear
            ' If any Clear from here to TaxEmployment_SimpleList throws, the four TaxFBAR caches
            ' that follow keep what they held. Reads through them can then still return the
            ' deleted entry until something else clears them.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear
            ' After a delete, all four TaxFBAR caches are emptied. Clearing only TaxFBAR would
            ' leave TaxFBAR_CodeGen, TaxFBAR_List and TaxFBAR_SimpleList holding whatever they had
            ' read before the entry was removed.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear
            ' As a worked case for a failure here, TaxFBAR_CodeGen is entry 44. If its Clear
            ' throws, TaxFBAR at entry 43 is already empty. TaxFBAR_List and TaxFBAR_SimpleList at
            ' entries 45 and 46, and the 151 entries after them, are left untouched.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear
            ' TaxHousehold and TaxIRAContribution, entries 47 to 54, complete the four-variant
            ' groups. The similarly named TaxReturn_Household and TaxReturn_IRAAccount are cleared
            ' later, in the TaxReturn group.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear
            ' The eleven TaxPayment entries, 55 to 65, match those in the save sub name for name,
            ' including the four that end in CodeGen with no underscore before it.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear
            ' TaxPFIC and TaxPFICSale take entries 66 to 71 here, as in the save sub. The
            ' case-insensitive order is what places them after TaxPayment.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList.Clear
            ' TaxProperty, TaxPropertyExpense and TaxPropertyImprovement fill entries 72 to 83
            ' with the same uneven suffix sets as in the save sub: GridList on the first, FullList
            ' on the second. Entry 83, TaxPropertyImprovement_SimpleList, ends the Tax* block
            ' before the TaxReturn group.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList.Clear
            ' The same 100 TaxReturn entries as in ExpireSaveRelatedCache, in the same order.
            ' Keeping the two lists identical is what makes a delete expire the same cached data
            ' as a save.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear
            ' The TaxReturn group spans entries 84 to 183 here as well, just over half of the
            ' calls in this sub. A throw anywhere inside it leaves the TaxSelfEmployment,
            ' TaxStateFiling and TaxUnemploymentBenefit entries and the last two names uncleared.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear
            ' TaxReturn_Client, entry 93, is cleared on its own line even though the Client
            ' entries at the top were emptied earlier in this sub.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Client.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList.Clear
            ' TaxReturn_FBAR and TaxReturn_FBARAsset are not covered by the TaxFBAR lines above.
            ' Without these two lines they would keep whatever they held before the delete.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear
            ' TaxReturn_FEIE and TaxReturn_FEIEExpense, entries 105 and 106, are the first caches
            ' after the FBAR pair. A throw while clearing either FBAR entry leaves these and every
            ' later TaxReturn_ cache as they were.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Health.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Household.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear
            ' Entries 116 to 121, from TaxReturn_IRSConsent1 to TaxReturn_IsConsentEmailRequired,
            ' show the mixed-case ordering. The IRS, ISA and Is names interleave as they would if
            ' all were lowercase, so keep that rule when placing a new name that starts with I.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear
            ' TaxReturn_List, entry 124, is one of three list caches in this group, with
            ' TaxReturn_WebList and TaxReturn_WinScreenList. Each is emptied by its own line.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList.Clear
            ' The 17 NonUS entries, 127 to 143, come before TaxReturn_OtherInfo. The 17
            ' TaxReturn_US entries, which share some of their endings, are cleared later at 163 to
            ' 179.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear
            ' TaxReturn_ReadyToSendToCCH, entry 154, shares its ending with
            ' Client_ReadyToSendToCCH at entry 9. Both are cleared after a delete, 145 statements
            ' apart.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear
            ' The TaxReturn_US entries from here to TaxReturn_USUnemploymentBenefit, 163 to 179,
            ' must match the save sub exactly, like the rest. TaxReturn_USTaxPaid sorts before
            ' TaxReturn_USTravel because ta comes before tr.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList.Clear
            ' TaxReturn_ValidQuestionSet, entry 180, sorts under V rather than next to
            ' TaxReturn_QuestionSet at entry 153, so look for it here when comparing the two subs.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear
            ' The twelve TaxSelfEmployment, TaxStateFiling and TaxUnemploymentBenefit entries, 184
            ' to 195, follow the TaxReturn group in both subs. Of these three bases, only
            ' TaxSelfEmployment has a CodeGen entry.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear
            ' TopData_TaxReturn, entry 196, is a separate cache from TaxReturn at entry 84 despite
            ' the shared word. It sorts here because to follows ta, and TSJType_Usage comes after
            ' it because ts follows to.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear
            ' The last of the 197 entries, matching the end of ExpireSaveRelatedCache. Any
            ' exception thrown earlier in this sub leaves this cache and the one before it still
            ' populated.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear
        End Sub

    End Class

End Namespace
