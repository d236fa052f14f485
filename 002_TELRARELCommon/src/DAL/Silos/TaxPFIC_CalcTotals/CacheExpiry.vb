' Empties, or does whatever the shared DAL.Helpers.Extensions.Clear helper does to a list, for 197
' cached-data lists in one parameterless call. It runs as one straight sequence with no branches,
' loops or return value. Each call pairs a CacheItem type from a Silos entry with the
' CacheItemList of the same-named entry under RENNONOR.DataLayer, so type argument and list always
' come from the same name. No call reads another's list or result. The only order rule is that an
' exception from any call stops the sequence, leaving every later list as it was.
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxPFIC_CalcTotals
	''' <summary>
	''' Holds no fields and no instance members, so no state lives here. Everything it touches is
	''' reached through the shared CacheItemList members of the RENNONOR.DataLayer entries. The
	''' namespace names one silo, but the sub reaches far beyond that silo's own entries, including
	''' client, address, payment and return data.
	''' </summary>
	Public Class CacheExpiry
		''' <summary>
		''' Shared and parameterless, so callers invoke it on the class with no instance and no
		''' arguments. There is no Try block, so an exception from any Clear call propagates
		''' straight to the caller. The lists after the failing line are then not reached.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()
			' Silos resolves against the enclosing namespaces, which by Visual Basic lookup find
			' DAL.Silos from inside DAL.Silos.TaxPFIC_CalcTotals. The same-shaped call repeats on
			' every line below, always naming the entry twice: once for the CacheItem type
			' argument, once for the list.
			DAL.Helpers.Extensions.Clear(Of Silos.Address.CacheItem)(RENNONOR.DataLayer.Address.CacheItemList)
			' The four export-log lines come in pairs, each log entry followed by its
			' _EmailNotificationList entry. Adding or removing one half of a pair here leaves the
			' other half's list still handled, since no line depends on another.
			DAL.Helpers.Extensions.Clear(Of Silos.CCHClientExportLog.CacheItem)(RENNONOR.DataLayer.CCHClientExportLog.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.CCHClientExportLog_EmailNotificationList.CacheItem)(RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.CCHTaxReturnExportLog.CacheItem)(RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.CCHTaxReturnExportLog_EmailNotificationList.CacheItem)(RENNONOR.DataLayer.CCHTaxReturnExportLog_EmailNotificationList.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.Client.CacheItem)(RENNONOR.DataLayer.Client.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.Client_CCHExport.CacheItem)(RENNONOR.DataLayer.Client_CCHExport.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.Client_List.CacheItem)(RENNONOR.DataLayer.Client_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.Client_ReadyToSendToCCH.CacheItem)(RENNONOR.DataLayer.Client_ReadyToSendToCCH.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.Client_Search.CacheItem)(RENNONOR.DataLayer.Client_Search.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.Client_TaxReturnReminderList.CacheItem)(RENNONOR.DataLayer.Client_TaxReturnReminderList.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.Client_TeamMemberList.CacheItem)(RENNONOR.DataLayer.Client_TeamMemberList.CacheItemList)
			' Single entries with no variants appear here and on the next line. A new entry added
			' to the data layer is not covered by this sub until a matching line, with both names
			' spelled the same, is added.
			DAL.Helpers.Extensions.Clear(Of Silos.DBUser_WebEmailVerify.CacheItem)(RENNONOR.DataLayer.DBUser_WebEmailVerify.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.EngagementLetter_IsTermsEmailRequired.CacheItem)(RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList)
			' LegacyProject and LegacyProject_List are separate lists. Removing either line leaves
			' that list untouched by this sub, while the other is still handled.
			DAL.Helpers.Extensions.Clear(Of Silos.LegacyProject.CacheItem)(RENNONOR.DataLayer.LegacyProject.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.LegacyProject_List.CacheItem)(RENNONOR.DataLayer.LegacyProject_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxCapitalGainProperty.CacheItem)(RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxCapitalGainProperty_CodeGen.CacheItem)(RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxCapitalGainProperty_List.CacheItem)(RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxCapitalGainProperty_SimpleList.CacheItem)(RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList)
			' The Improvement group has three lines, base plus _List and _SimpleList. It is
			' separate from the TaxPropertyImprovement group further down, which has its own four
			' lines, and from TaxReturn_CapitalGainPropertyImprovement in the return block.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxCapitalGainPropertyImprovement.CacheItem)(RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxCapitalGainPropertyImprovement_List.CacheItem)(RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxCapitalGainPropertyImprovement_SimpleList.CacheItem)(RENNONOR.DataLayer.TaxCapitalGainPropertyImprovement_SimpleList.CacheItemList)
			' The RentalPeriod group mirrors the Improvement group in shape: three lines, with no
			' _CodeGen entry.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxCapitalGainPropertyRentalPeriod.CacheItem)(RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxCapitalGainPropertyRentalPeriod_List.CacheItem)(RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItem)(RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItemList)
			' From here the four-line pattern repeats for several entries: base, _CodeGen, _List,
			' _SimpleList. It covers charity contributions, dependent providers, employers,
			' employment, FBAR, households and IRA contributions, each group keeping that same
			' order.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxCharityContribution.CacheItem)(RENNONOR.DataLayer.TaxCharityContribution.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxCharityContribution_CodeGen.CacheItem)(RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxCharityContribution_List.CacheItem)(RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxCharityContribution_SimpleList.CacheItem)(RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList)
			' Same four-line shape as the group above. Keep the type argument and list name
			' identical on each line when copying this shape for a new entry.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxDependentProvider.CacheItem)(RENNONOR.DataLayer.TaxDependentProvider.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxDependentProvider_CodeGen.CacheItem)(RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxDependentProvider_List.CacheItem)(RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxDependentProvider_SimpleList.CacheItem)(RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList)
			' The employer group precedes the employment group. The two are distinct entries with
			' distinct lists, so each needs its own four lines.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxEmployer.CacheItem)(RENNONOR.DataLayer.TaxEmployer.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxEmployer_CodeGen.CacheItem)(RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxEmployer_List.CacheItem)(RENNONOR.DataLayer.TaxEmployer_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxEmployer_SimpleList.CacheItem)(RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList)
			' The employment group has four lines, matching the employer group above.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxEmployment.CacheItem)(RENNONOR.DataLayer.TaxEmployment.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxEmployment_CodeGen.CacheItem)(RENNONOR.DataLayer.TaxEmployment_CodeGen.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxEmployment_List.CacheItem)(RENNONOR.DataLayer.TaxEmployment_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxEmployment_SimpleList.CacheItem)(RENNONOR.DataLayer.TaxEmployment_SimpleList.CacheItemList)
			' The FBAR group has four lines. It is separate from TaxReturn_FBAR and
			' TaxReturn_FBARAsset in the return block, which are handled by their own lines there.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxFBAR.CacheItem)(RENNONOR.DataLayer.TaxFBAR.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxFBAR_CodeGen.CacheItem)(RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxFBAR_List.CacheItem)(RENNONOR.DataLayer.TaxFBAR_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxFBAR_SimpleList.CacheItem)(RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList)
			' The household group has four lines. TaxReturn_Household later in the return block is
			' a different entry with its own list.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxHousehold.CacheItem)(RENNONOR.DataLayer.TaxHousehold.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxHousehold_CodeGen.CacheItem)(RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxHousehold_List.CacheItem)(RENNONOR.DataLayer.TaxHousehold_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxHousehold_SimpleList.CacheItem)(RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList)
			' The IRA contribution group has four lines. TaxReturn_IRAAccount later is a separate
			' entry and list.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxIRAContribution.CacheItem)(RENNONOR.DataLayer.TaxIRAContribution.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxIRAContribution_CodeGen.CacheItem)(RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxIRAContribution_List.CacheItem)(RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxIRAContribution_SimpleList.CacheItem)(RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPayment.CacheItem)(RENNONOR.DataLayer.TaxPayment.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPayment_IRSList.CacheItem)(RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPayment_IRSSimpleList.CacheItem)(RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPayment_NonUSList.CacheItem)(RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPayment_NonUSSimpleList.CacheItem)(RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList)
			' The four payment CodeGen lines are spread through the group rather than kept
			' together: two sit here and two more among the US state lines below. Each names a
			' distinct entry, so each list needs its own line.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPayment_USEstimateCodeGen.CacheItem)(RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPayment_USExtensionCodeGen.CacheItem)(RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPayment_USStateList.CacheItem)(RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList)
			' A state CodeGen entry sits between the state list and its SimpleList, since the
			' group keeps its entries in name order rather than by kind.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItem)(RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPayment_USStateRefundCodeGen.CacheItem)(RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPayment_USStateSimpleList.CacheItem)(RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList)
			' The PFIC group has three lines, base, _List and _SimpleList, with no _CodeGen line.
			' The three PFIC sale lines that follow have the same shape.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPFIC.CacheItem)(RENNONOR.DataLayer.TaxPFIC.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPFIC_List.CacheItem)(RENNONOR.DataLayer.TaxPFIC_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPFIC_SimpleList.CacheItem)(RENNONOR.DataLayer.TaxPFIC_SimpleList.CacheItemList)
			' The PFIC sale lines follow the PFIC lines directly. TaxReturn_PFIC and
			' TaxReturn_PFICSale in the return block are further distinct entries with their own
			' lines.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPFICSale.CacheItem)(RENNONOR.DataLayer.TaxPFICSale.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPFICSale_List.CacheItem)(RENNONOR.DataLayer.TaxPFICSale_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPFICSale_SimpleList.CacheItem)(RENNONOR.DataLayer.TaxPFICSale_SimpleList.CacheItemList)
			' The property group uses _GridList where most other groups use _List. Its variants
			' are base, _CodeGen, _GridList and _SimpleList.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxProperty.CacheItem)(RENNONOR.DataLayer.TaxProperty.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxProperty_CodeGen.CacheItem)(RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxProperty_GridList.CacheItem)(RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxProperty_SimpleList.CacheItem)(RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList)
			' The property expense group has _FullList and _List but no _SimpleList line, giving
			' four lines with a different mix from the groups around it.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPropertyExpense.CacheItem)(RENNONOR.DataLayer.TaxPropertyExpense.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPropertyExpense_CodeGen.CacheItem)(RENNONOR.DataLayer.TaxPropertyExpense_CodeGen.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPropertyExpense_FullList.CacheItem)(RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPropertyExpense_List.CacheItem)(RENNONOR.DataLayer.TaxPropertyExpense_List.CacheItemList)
			' The property improvement group returns to the base, _CodeGen, _List, _SimpleList
			' shape.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPropertyImprovement.CacheItem)(RENNONOR.DataLayer.TaxPropertyImprovement.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPropertyImprovement_CodeGen.CacheItem)(RENNONOR.DataLayer.TaxPropertyImprovement_CodeGen.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPropertyImprovement_List.CacheItem)(RENNONOR.DataLayer.TaxPropertyImprovement_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxPropertyImprovement_SimpleList.CacheItem)(RENNONOR.DataLayer.TaxPropertyImprovement_SimpleList.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn.CacheItem)(RENNONOR.DataLayer.TaxReturn.CacheItemList)
			' Every TaxReturn_ line stands alone. Handling the base TaxReturn list on the line
			' above reaches none of these, and removing one leaves only that one list untouched.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_AdvanceChildTaxCredit.CacheItem)(RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_AlimonyPaid.CacheItem)(RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_AlimonyReceived.CacheItem)(RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_BankAccount.CacheItem)(RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_BFR.CacheItem)(RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_CapitalGainProperty.CacheItem)(RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_CapitalGainPropertyImprovement.CacheItem)(RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItem)(RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_Client.CacheItem)(RENNONOR.DataLayer.TaxReturn_Client.CacheItemList)
			' The two address entries in the return block, correspondence here and residential
			' further down, are separate from the plain Address entry at the top. Each of the
			' three has its own line.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_CorrespondenceAddress.CacheItem)(RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_DataSubmissionReport.CacheItem)(RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_DataSubmissionReportRequired.CacheItem)(RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_DateLeftUS.CacheItem)(RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_Dependent.CacheItem)(RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_DependentExpense.CacheItem)(RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_EducationExpense.CacheItem)(RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_Expenses.CacheItem)(RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_FATCAAsset.CacheItem)(RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_FBAR.CacheItem)(RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_FBARAsset.CacheItem)(RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_FEIE.CacheItem)(RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_FEIEExpense.CacheItem)(RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_FrontloadChecklistReport.CacheItem)(RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_Gift.CacheItem)(RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_Health.CacheItem)(RENNONOR.DataLayer.TaxReturn_Health.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_HomeHistory.CacheItem)(RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_Household.CacheItem)(RENNONOR.DataLayer.TaxReturn_Household.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_HSAContribution.CacheItem)(RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_HSADistribution.CacheItem)(RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_IPPIN.CacheItem)(RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_IRAAccount.CacheItem)(RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList)
			' Both consent entries are listed, numbered 1 and 2, each with its own list, so each
			' must be kept or removed separately.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_IRSConsent1.CacheItem)(RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_IRSConsent2.CacheItem)(RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_IRSStimulusPayment.CacheItem)(RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_ISA.CacheItem)(RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_IsConfirmNotification.CacheItem)(RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_IsConsentEmailRequired.CacheItem)(RENNONOR.DataLayer.TaxReturn_IsConsentEmailRequired.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_LastTaxFileYear.CacheItem)(RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_LifeInsurance.CacheItem)(RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList)
			' TaxReturn_List, TaxReturn_Search, TaxReturn_Simple, TaxReturn_WebList and
			' TaxReturn_WinScreenList are each separate entries in the return block. Each needs
			' its own line, as with the Client variants near the top.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_List.CacheItem)(RENNONOR.DataLayer.TaxReturn_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_MaritalStatus.CacheItem)(RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_Nationality.CacheItem)(RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_NonUSCapitalGainNonProperty.CacheItem)(RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_NonUSCompany.CacheItem)(RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_NonUSDividend.CacheItem)(RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_NonUSEmployerPension.CacheItem)(RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_NonUSEmployment.CacheItem)(RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_NonUSEmploymentIncome.CacheItem)(RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_NonUSEmploymentStockOption.CacheItem)(RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_NonUSFund.CacheItem)(RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_NonUSInterest.CacheItem)(RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_NonUSPartnership.CacheItem)(RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_NonUSPrivatePension.CacheItem)(RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_NonUSSelfEmployment.CacheItem)(RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_NonUSSelfEmploymentExpense.CacheItem)(RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_NonUSSelfEmploymentVehicle.CacheItem)(RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_NonUSTaxPaid.CacheItem)(RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_NonUSTrust.CacheItem)(RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_NonUSUnemploymentBenefit.CacheItem)(RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_OtherInfo.CacheItem)(RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_PFIC.CacheItem)(RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_PFICSale.CacheItem)(RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_PropertyExpense.CacheItem)(RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_PropertyImprovement.CacheItem)(RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_PropertyIncome.CacheItem)(RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_QualifiedHealthPlan.CacheItem)(RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList)
			' The question screen, screen count and question set entries sit together here.
			' TaxReturn_ValidQuestionSet, a separate entry, comes much later in name order.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_QuestionScreen.CacheItem)(RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_QuestionScreenCount.CacheItem)(RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_QuestionSet.CacheItem)(RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_ReadyToSendToCCH.CacheItem)(RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_ResidentialAddress.CacheItem)(RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_Search.CacheItem)(RENNONOR.DataLayer.TaxReturn_Search.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_Simple.CacheItem)(RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_SIPP.CacheItem)(RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_Start.CacheItem)(RENNONOR.DataLayer.TaxReturn_Start.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_StateFiling.CacheItem)(RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_StateFilingIdentity.CacheItem)(RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_TermsConsent.CacheItem)(RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList)
			' The US income, expense and payment lines begin here. The US self-employment expense
			' and vehicle entries below mirror the non-US ones above and need their own lines.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_USCapitalGainNonProperty.CacheItem)(RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_USCharityContribution.CacheItem)(RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_USDividend.CacheItem)(RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_USEmploymentIncome.CacheItem)(RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_USEmploymentStockOption.CacheItem)(RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_USGovtPayment.CacheItem)(RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_USInterest.CacheItem)(RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_USPartnership.CacheItem)(RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_USProperty.CacheItem)(RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_USRetirement.CacheItem)(RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_USSelfEmployment.CacheItem)(RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_USSelfEmploymentExpense.CacheItem)(RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_USSelfEmploymentVehicle.CacheItem)(RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_USStudentLoan.CacheItem)(RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_USTaxPaid.CacheItem)(RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_USTravel.CacheItem)(RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_USUnemploymentBenefit.CacheItem)(RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_ValidQuestionSet.CacheItem)(RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_VirtualCurrency.CacheItem)(RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_WebList.CacheItem)(RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList)
			' The last line of the return block. Anything after it comes from the remaining
			' entries in name order.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxReturn_WinScreenList.CacheItem)(RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxSelfEmployment.CacheItem)(RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxSelfEmployment_CodeGen.CacheItem)(RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxSelfEmployment_NonUSList.CacheItem)(RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxSelfEmployment_NonUSSimpleList.CacheItem)(RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxSelfEmployment_USList.CacheItem)(RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxSelfEmployment_USSimpleList.CacheItem)(RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList)
			' The state filing group has three lines, base, _List and _SimpleList, with no
			' _CodeGen line. TaxReturn_StateFiling and TaxReturn_StateFilingIdentity in the return
			' block are separate entries.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxStateFiling.CacheItem)(RENNONOR.DataLayer.TaxStateFiling.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxStateFiling_List.CacheItem)(RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxStateFiling_SimpleList.CacheItem)(RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList)
			' The unemployment benefit group has three lines with no _CodeGen entry.
			' TaxReturn_NonUSUnemploymentBenefit and TaxReturn_USUnemploymentBenefit are handled
			' separately in the return block.
			DAL.Helpers.Extensions.Clear(Of Silos.TaxUnemploymentBenefit.CacheItem)(RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxUnemploymentBenefit_List.CacheItem)(RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TaxUnemploymentBenefit_SimpleList.CacheItem)(RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList)
			DAL.Helpers.Extensions.Clear(Of Silos.TopData_TaxReturn.CacheItem)(RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList)
			' The final call. Once it returns without an exception, every one of the 197 lists
			' named in this sub has been passed to the helper exactly once, and the sub returns to
			' its caller with no result.
			DAL.Helpers.Extensions.Clear(Of Silos.TSJType_Usage.CacheItem)(RENNONOR.DataLayer.TSJType_Usage.CacheItemList)
		End Sub
	End Class
End Namespace
