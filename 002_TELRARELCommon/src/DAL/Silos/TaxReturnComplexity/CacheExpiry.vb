' Empties the in-memory cache lists of a fixed set of RENNONOR DataLayer types that carry
' tax-return data. It does this through one Shared method that calls Clear on each type's
' CacheItemList in turn. It takes no arguments, so it drops every cached entry for every return,
' not just entries for the return that changed. The only state it touches is the list each type
' keeps under its own name. Any other code that reads those lists will find them empty after this
' method returns.
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxReturnComplexity
''' <summary>
''' The class holds no fields and is never instantiated by its own code. Its single member is
''' Shared, so callers use CacheExpiry.ExpireSaveRelatedCache() directly.
''' </summary>
Public Class CacheExpiry
    ''' <summary>
    ''' Clears run one after another with no error handling. If one Clear throws, the exception
    ''' leaves the method at once: lists already cleared stay empty, and every list after it keeps
    ''' its entries. The set of types is fixed in code, so any new cached DataLayer type that must
    ''' be dropped here has to be added by hand in its sorted place.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' Every name is rooted at Global. This file sits in namespace
        ' TELRAREL.Common.DAL.Silos.TaxReturnComplexity and imports TELRAREL.Common.DAL.Helpers. Without
        ' the prefix, TELRAREL or Helpers could bind to a nearer name than the root DataLayer types.
        ' Entities come in variants (plain, _CodeGen, _List, _SimpleList), and each variant has
        ' its own CacheItemList. Clearing only the plain type would leave list and code views
        ' stale.
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()
        ' TaxCapitalGainProperty follows the full four-variant pattern, with its plain type
        ' cleared just above. Leaving out any one of these four lines would leave that view
        ' serving entries from before the clear.
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()
        ' TaxEmployer, TaxHousehold and TaxIRAContribution each repeat the same four variants in
        ' the same order: plain, _CodeGen, _List, _SimpleList. Comparing the blocks side by side
        ' makes a missing variant easy to spot.
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_CodeGen.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_List.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxIRAContribution_SimpleList.CacheItemList.Clear()
        ' TaxPayment breaks the four-variant pattern. It has no _CodeGen or _List twin and instead
        ' splits into IRS, NonUS and US views, ten in all after the plain type. Each view keeps
        ' its own list, so clearing TaxPayment alone would leave all ten untouched.
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSList.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSList.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear()
        ' The estimate, extension, prior-year-balance and refund types are separate CodeGen types
        ' per payment kind, not one type with a switch. Each therefore needs its own line, even
        ' though they sit next to the state list views.
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateList.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear()
        ' TaxProperty uses _GridList where the other entities use _List. Only the name differs; it
        ' is cleared the same way and belongs to the same family.
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
        ' TaxPropertyExpense appears only in its _FullList form. No plain, _CodeGen or _SimpleList
        ' type of that name is cleared here.
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()
        ' TaxReturn and the long run of TaxReturn_ types after it are each their own type with
        ' their own list. All of them are cleared every time, whichever part of a return was
        ' saved, because the method is given nothing to narrow the set.
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BankAccount.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_BFR.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Client.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DateLeftUS.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Dependent.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_EducationExpense.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Expenses.CacheItemList.Clear()
        ' FATCAAsset, FBAR and FBARAsset are three distinct types. Clearing one leaves the other
        ' two lists as they were, so all three lines are needed.
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FATCAAsset.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBAR.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIE.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Health.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HomeHistory.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Household.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSAContribution.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_HSADistribution.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IPPIN.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ISA.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_IsConfirmNotification.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_List.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Nationality.CacheItemList.Clear()
        ' NonUS and US forms of the same income kind are separate types, for example NonUSDividend
        ' here and USDividend further down. Both forms must stay in the list for the clear to be
        ' complete.
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSFund.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPartnership.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList.Clear()
        ' NonUSSelfEmployment and its Expense and Vehicle types mirror the USSelfEmployment,
        ' Expense and Vehicle trio further down. When a type is added to one side, check whether
        ' its twin on the other side needs a line too.
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSTrust.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_OtherInfo.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFIC.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PFICSale.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Search.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_SIPP.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_Start.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
        ' The US section types run from here to TaxReturn_USUnemploymentBenefit in name order. As
        ' with the NonUS run, each is cleared on its own line.
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USCharityContribution.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USGovtPayment.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USPartnership.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USProperty.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USRetirement.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmployment.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USStudentLoan.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTaxPaid.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USTravel.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturn_WebList.CacheItemList.Clear()
        ' Every type is placed by name, compared without regard to case. That is why
        ' TaxReturnComplexity follows TaxReturn_WebList rather than preceding the underscore
        ' names. Keeping this order makes duplicates and gaps easy to find when adding a line.
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxReturnComplexity.CacheItemList.Clear()
        ' TaxSelfEmployment has a _CodeGen type plus US and NonUS list and simple-list splits, so
        ' six lists are cleared for it, not four.
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()
        ' TaxStateFiling and TaxUnemploymentBenefit each have a plain, a _List and a _SimpleList
        ' type but no _CodeGen type here, so three Clears each.
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear()
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear()
        ' TopData_TaxReturn is the one type whose name does not begin with Tax, so it sorts and
        ' runs last. Nothing in this method reads any list after clearing it, so moving it would
        ' not change the outcome unless an earlier Clear throws.
        Global.TELRAREL.Common.Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()

    End Sub
End Class
End Namespace
