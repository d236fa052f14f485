Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxPFIC
    ''' <summary>
    ''' Holds the cache-clearing steps for the TaxPFIC table, one sub for after a save and one for
    ''' after a delete. Both subs are Shared and the class declares no fields, so callers invoke
    ''' them without an instance and no state carries over between calls.
    ''' </summary>
    Public Class CacheExpiry
        ''' <summary>
        ''' Empties 197 cache lists after a TaxPFIC row is saved. The entries match
        ''' ExpireDeleteRelatedCache one for one and in the same order, so a save and a delete
        ''' currently leave exactly the same caches empty. An entry added to or removed from only
        ''' one of the two subs makes them differ. Call this only after the save has been written. A
        ''' read that runs between an earlier clear and the write could fill a list again with the
        ''' rows as they were before the save.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()
            ' Expires the items regarding the tables whose rows can be deleted in this table's delete statements
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Address.CacheItemList.Clear
            ' The CCH export log lists and their email-notification lists are emptied here along
            ' with the data lists, so they too start empty on their next read after a save.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear
            ' The _EmailNotificationList form gets its own Clear call straight after its base
            ' CCHClientExportLog entry, so it starts empty after a save whatever happens to the
            ' base entry.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear
            ' The tax-return export log pair has the same shape as the client pair: base list
            ' first, then its _EmailNotificationList. Removing one call of a pair here but not its
            ' twin in ExpireDeleteRelatedCache breaks the entry-for-entry match between the two
            ' subs.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear
            ' After these four calls, both export log names and both notification lists have been
            ' cleared before any Client list is touched. If a later Clear throws, these four stay
            ' cleared.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear
            ' From here the client-level lists (Client, Client_List, Client_Search,
            ' Client_TeamMemberList and the rest) are emptied as well as the return-level ones.
            ' Their next read then starts from an empty list rather than one filled before the
            ' save.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear
            ' No Try block surrounds any of these calls. An exception from one Clear ends the sub
            ' at that call and passes to the caller, and every list below the failing one keeps
            ' what it held before the save.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear
            ' Client_CCHExport and Client_ReadyToSendToCCH sit among the client lists. CCH-named
            ' lists are therefore cleared in three places in this sub: the export logs above,
            ' these two client entries, and TaxReturn_ReadyToSendToCCH further down.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear
            ' Client_TaxReturnReminderList carries a TaxReturn part in its name but is cleared
            ' here in the client block, not in the TaxReturn block lower down. A search for
            ' TaxReturn_ entries alone will not find it.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear
            ' Client_TeamMemberList closes the 7 client entries. The clears run one after another
            ' and this sub takes no lock, so a read on another thread during the call can find
            ' some lists already empty and later ones still filled.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear
            ' DBUser_WebEmailVerify and EngagementLetter_IsTermsEmailRequired are cleared on every
            ' TaxPFIC save too. Removing them from this sub means they keep whatever they held
            ' before the save.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear
            ' The class keeps no record that a clear has already run. Two saves in a row each
            ' clear every one of these lists again, and nothing here skips a list because it was
            ' cleared a moment earlier.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear
            ' LegacyProject and LegacyProject_List make a two-entry group. The base name and its
            ' _List form are cleared separately, in that order.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear
            ' After LegacyProject_List comes the run of type-level groups. Every name from here to
            ' the end of the sub begins with Tax, TopData or TSJType.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear
            ' Each base type is followed by its _CodeGen, _List and _SimpleList entries, each
            ' cleared by its own name. This sub never relies on clearing the base type to empty
            ' its variants.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear
            ' TaxCapitalGainProperty is one of eight groups in this run with all four forms: base,
            ' _CodeGen, _List and _SimpleList. Those eight groups give 32 of the run's 38 entries.
            ' The other 6 come from the two three-entry groups just after.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear
            ' TaxCapitalGainPropertyImprovement is cleared in three forms: base, _List and
            ' _SimpleList. No _CodeGen name is cleared for it, so its group has three entries
            ' instead of four.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList.Clear
            ' TaxCapitalGainPropertyRentalPeriod uses the same three forms as the improvement
            ' entries above. That gives the TaxCapitalGainProperty family 4 + 3 + 3 = 10 entries.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItemList.Clear
            ' TaxCharityContribution starts the next four-form group. In each such group the base
            ' name is cleared first, then _CodeGen, _List and _SimpleList, and both subs keep that
            ' inner order.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList.Clear
            ' The four-form pattern repeats here unchanged. Adding a fifth form for one of these
            ' types means adding its Clear call both here and in ExpireDeleteRelatedCache, at the
            ' matching position.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear
            ' TaxEmployer and TaxEmployment are cleared one group after the other, but they are
            ' separate names. This sub does not rely on one group's clears to reach the other, so
            ' each has its own four calls.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear
            ' TaxFBAR's four entries are cleared here, and TaxReturn_FBAR and TaxReturn_FBARAsset
            ' are cleared later in the TaxReturn block. FBAR-named lists are therefore emptied in
            ' two separate places in this sub.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear
            ' TaxHousehold follows the same split: its type-level group is cleared here and
            ' TaxReturn_Household in the TaxReturn block below. Both places must stay in the sub
            ' for every Household-named list to be emptied.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear
            ' TaxIRAContribution ends the run of 38 base-and-variant entries that began with
            ' TaxCapitalGainProperty. TaxReturn_IRAAccount is a different name and is cleared in
            ' the TaxReturn block.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear
            ' The TaxPayment entries are cleared in variants by name: IRS, NonUS, USState and the
            ' CodeGen forms for estimates, extensions, prior-year balances and refunds.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear
            ' TaxPayment's variants do not use the plain _List and _SimpleList forms. Each name
            ' carries a region part (IRS, NonUS, USState), so this group is the base plus 10
            ' region-specific names, 11 in all.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear
            ' _USEstimateCodeGen and _USExtensionCodeGen have no matching _List form in this
            ' group. Like every other entry, each is cleared by its own name.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear
            ' Four entries share the USState part: _USStateList, _USStatePriorYearBalanceCodeGen,
            ' _USStateRefundCodeGen and _USStateSimpleList. They are cleared one after another.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear
            ' With this entry all 11 TaxPayment names have been cleared, just before the TaxPFIC
            ' entries for the table this class serves.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear
            ' TaxPFIC's own lists, with the TaxPFICSale lists beside them, are part of the set.
            ' Without them a read right after the save could return a cached TaxPFIC or
            ' TaxPFICSale row as it was before the save.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC.CacheItemList.Clear
            ' TaxPFIC's group has three entries, base, _List and _SimpleList, with no _CodeGen
            ' entry. Its own table therefore accounts for 3 of the 197 clears, and TaxPFICSale
            ' adds another 3 right after.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList.Clear
            ' TaxPFICSale is cleared in the same three forms as TaxPFIC. Removing these three
            ' calls would leave the TaxPFICSale lists filled after a TaxPFIC save while the
            ' TaxPFIC lists are emptied.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList.Clear
            ' TaxProperty's third form is _GridList rather than _List. The call names that list
            ' exactly, so renaming it breaks this line and its twin in the delete sub at compile
            ' time.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear
            ' TaxPropertyExpense is cleared in four forms: base, _CodeGen, _FullList and _List. It
            ' has no _SimpleList entry here, and _FullList and _List are two different names, each
            ' with its own Clear call.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList.Clear
            ' TaxPropertyImprovement uses the usual four forms. It ends the 12 entries of the
            ' TaxProperty family, placed just before the TaxReturn block.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList.Clear
            ' TaxReturn and every TaxReturn_* list follow, from TaxReturn_AdvanceChildTaxCredit
            ' through TaxReturn_WinScreenList. This is the largest block and covers incomes,
            ' assets, addresses, consents and question screens for the return.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear
            ' Counting its comment-separated pieces together, the TaxReturn block holds 100
            ' entries: TaxReturn itself and 99 TaxReturn_* names. That is just over half of the
            ' 197 this sub clears.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear
            ' TaxReturn_Client is a return-level entry cleared here, apart from the 7 client-level
            ' lists near the top. Each place clears different names, so both are needed for every
            ' Client-named list to be emptied.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Client.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear
            ' TaxReturn_DataSubmissionReport and TaxReturn_DataSubmissionReportRequired are two
            ' separate names. The sub gives each its own call rather than relying on the first to
            ' empty the second.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear
            ' TaxReturn_FATCAAsset, TaxReturn_FBAR and TaxReturn_FBARAsset are cleared here at
            ' return level. Together with the four TaxFBAR entries above, all of these names start
            ' empty after a save.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear
            ' TaxReturn_FEIE and TaxReturn_FEIEExpense are a base name and a longer name cleared
            ' back to back. As elsewhere, each gets its own call.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Health.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Household.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList.Clear
            ' TaxReturn_IPPIN through TaxReturn_IsConsentEmailRequired are cleared the same way as
            ' the list-named entries. The sub makes the same CacheItemList.Clear call on every
            ' name, whatever its suffix.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear
            ' TaxReturn_IRSConsent1 and TaxReturn_IRSConsent2 are two names with numeric endings.
            ' Both are cleared, in that order, here and in the delete sub.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear
            ' TaxReturn_IsConfirmNotification and TaxReturn_IsConsentEmailRequired are cleared
            ' here, while EngagementLetter_IsTermsEmailRequired is cleared near the top. The
            ' Is-named entries are spread over two places in this sub.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear
            ' TaxReturn_List is a single entry, not a group. The TaxReturn block has no _CodeGen
            ' or _SimpleList form of TaxReturn itself.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList.Clear
            ' The 17 TaxReturn_NonUS* entries run from here to TaxReturn_NonUSUnemploymentBenefit.
            ' The TaxReturn_US* entries sit later, after TaxReturn_TermsConsent.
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
            ' TaxReturn_OtherInfo ends the first stretch of the TaxReturn block. The stretch
            ' resumes with TaxReturn_PFIC and no other call between, so the block is one run of
            ' 100 calls broken only by comments.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList.Clear
            ' TaxReturn_PFIC and TaxReturn_PFICSale sit here by alphabetical order rather than
            ' next to the TaxPFIC entries. Both the TaxPFIC lists and these return-level lists are
            ' cleared on every call.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList.Clear
            ' TaxReturn_PFICSale clears the sale entries at return level, just as the TaxPFICSale
            ' group above clears them at type level. Sale-named lists are therefore cleared at
            ' both levels, as the PFIC ones are.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList.Clear
            ' TaxReturn_PropertyExpense, _PropertyImprovement and _PropertyIncome are return-level
            ' names. These three and the 12 TaxProperty-family entries above are all cleared on
            ' each call.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear
            ' TaxReturn_QuestionScreen and TaxReturn_QuestionScreenCount are separate names, even
            ' though one extends the other. Clearing the first is not counted on to clear the
            ' count.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear
            ' TaxReturn_QuestionSet here and TaxReturn_ValidQuestionSet later are two different
            ' names, each cleared on its own. A search for QuestionSet finds both.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear
            ' TaxReturn_ReadyToSendToCCH is cleared alongside Client_ReadyToSendToCCH above, so
            ' the client-level and return-level forms of that list both start empty after a save.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear
            ' TaxReturn_ResidentialAddress, like TaxReturn_CorrespondenceAddress above, is cleared
            ' in addition to the Address entry at the top of the sub.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear
            ' TaxReturn_Search is cleared here and Client_Search at the top. Both are emptied on
            ' every call, so neither keeps what it held before the save.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList.Clear
            ' TaxReturn_Start, TaxReturn_StateFiling and TaxReturn_StateFilingIdentity come before
            ' TaxReturn_TermsConsent. TaxReturn_StateFiling is a separate name from the
            ' TaxStateFiling group cleared near the end.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear
            ' The 17 TaxReturn_US* entries start here, the same count as the NonUS run above. A
            ' name added to either run needs its twin in ExpireDeleteRelatedCache to keep the two
            ' subs matched.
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
            ' TaxReturn_ValidQuestionSet, TaxReturn_VirtualCurrency, TaxReturn_WebList and
            ' TaxReturn_WinScreenList are the last four TaxReturn entries. After them the sub
            ' returns to type-level groups.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear
            ' TaxSelfEmployment splits its lists by region, as TaxPayment does. After the base and
            ' _CodeGen come _NonUSList, _NonUSSimpleList, _USList and _USSimpleList, six entries
            ' in all.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear
            ' TaxStateFiling has three entries here: base, _List and _SimpleList. Like TaxPFIC, it
            ' has no _CodeGen entry in this sub.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear
            ' TaxUnemploymentBenefit follows the same three-form pattern. With
            ' TaxReturn_NonUSUnemploymentBenefit and TaxReturn_USUnemploymentBenefit above, five
            ' UnemploymentBenefit names are cleared on each call.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear
            ' TopData_TaxReturn and TSJType_Usage close the list. Compared without regard to case,
            ' "To" sorts before "TS", which is why TopData comes first here.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear
            ' TSJType_Usage is the 197th and final clear. If the sub returns normally, every
            ' listed name has been cleared once. If it throws partway, only the names above the
            ' failing call have been cleared.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear
        End Sub
        ''' <summary>
        ''' Empties the same 197 lists as ExpireSaveRelatedCache, in the same order. Run it only
        ''' after the delete has been written, or a read in between could cache the removed row
        ''' again.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()
            ' Expires the items that use tables whose rows are deleted in this table's delete statements
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Address.CacheItemList.Clear
            ' The four export log and notification names are cleared here in the same order as in
            ' ExpireSaveRelatedCache, directly after Address.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList.Clear
            ' Client-level lists are emptied on delete just as on save, so a deleted TaxPFIC row
            ' leaves no client list holding its pre-delete contents.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client.CacheItemList.Clear
            ' An exception from any Clear in this sub also ends it at that call, because nothing
            ' here catches it. Every list below, including the TaxPFIC lists further down, then
            ' keeps what it held before the delete.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_CCHExport.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_Search.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList.Clear
            ' DBUser_WebEmailVerify and EngagementLetter_IsTermsEmailRequired are cleared after a
            ' delete exactly as after a save. Dropping them from only one sub would make a delete
            ' and a save expire different sets.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear
            ' LegacyProject and LegacyProject_List sit at the same positions as in the save sub.
            ' The two subs share no helper, so every shared entry is written out twice and must be
            ' edited twice.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear
            ' The 38-entry run from TaxCapitalGainProperty to TaxIRAContribution starts here. It
            ' has the same three-form groups for the improvement and rental-period names as the
            ' save sub.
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
            ' Each four-form group here, TaxFBAR included, clears base, _CodeGen, _List and
            ' _SimpleList in that order. Each matches its group in the save sub position for
            ' position.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear
            ' All 11 TaxPayment names, the base plus ten IRS, NonUS and USState variants, are
            ' cleared here. None is skipped on delete, even though the deleted row is a TaxPFIC
            ' row.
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
            ' Without the TaxPFIC and TaxPFICSale entries, a cached list read after the delete
            ' could still include the row just removed.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC.CacheItemList.Clear
            ' Each of the three TaxPFIC forms gets its own call. Leaving out _List or _SimpleList
            ' would leave that form as it was before the delete, even with the base entry empty.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList.Clear
            ' TaxPFICSale's three forms follow. The sub clears them on every delete whether or not
            ' any sale rows went with the removed TaxPFIC row, since nothing here looks at any
            ' row.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList.Clear
            ' TaxProperty, with its _GridList form, starts the 12-entry TaxProperty family. These
            ' are the same 12 names the save sub clears just before its TaxReturn block.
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
            ' The full TaxReturn block is cleared on delete as well, including TaxReturn_PFIC and
            ' TaxReturn_PFICSale, matching the save sub entry for entry.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear
            ' The TaxReturn block here again holds 100 entries, TaxReturn plus 99 TaxReturn_*
            ' names. It runs unbroken by any comment to TaxReturn_WinScreenList.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear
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
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear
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
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear
            ' Keeping each entry at the same position relative to its neighbours, as
            ' TaxReturn_List is here, lets the two subs be compared line against line.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList.Clear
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
            ' Once these two calls have run, every PFIC-named list this class clears has been
            ' emptied: three TaxPFIC, three TaxPFICSale and these two return-level names, eight in
            ' all.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear
            ' TaxReturn_ReadyToSendToCCH is cleared here and Client_ReadyToSendToCCH near the top.
            ' After a delete both forms start empty, the same pair the save sub clears.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheItemList.Clear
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
            ' TaxReturn_USProperty is one of the 17 TaxReturn_US* entries; the NonUS run earlier
            ' in the block also has 17. Both runs are identical to their counterparts in the save
            ' sub.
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
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear
            ' The six TaxSelfEmployment names (base, _CodeGen, and the NonUS and US list and
            ' simple-list forms) are cleared here. They sit at the same place as in the save sub,
            ' right after the TaxReturn block.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear
            ' TaxStateFiling and TaxUnemploymentBenefit close the type-level groups with three
            ' entries each. These are the same forms the save sub clears for them.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear
            ' As in the save sub, this sub takes no lock. A read on another thread during a delete
            ' can see earlier lists already empty while these later ones are not yet cleared.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear
            ' TopData_TaxReturn and TSJType_Usage end the delete list in the same case-insensitive
            ' order as the save list.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear
            ' TSJType_Usage is the last of 197 clears, the same count as the save sub. A caller
            ' that gets control back without an exception has had every listed name cleared once,
            ' and the sub returns nothing to confirm it.
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear
        End Sub
    End Class
End Namespace
