' Drops cached data held by a long series of DataLayer members by calling Clear on each member's
' CacheItemList, one after another. The sub keeps no state of its own and takes no arguments. It
' only empties the lists, so the next read through each member finds nothing cached that was held
' before the call. The lists are cleared in sequence, with no lock spanning them and no error
' handling. An exception from any Clear therefore stops the sub and leaves every later list in the
' sequence still filled.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR


Namespace DAL.Silos.WinScreen_SortOrder
''' <summary>
''' Holds only the shared sub below and no instance members, so callers reach it through the class
''' name without creating an instance.
''' </summary>
Public Class CacheExpiry


	''' <summary>
	''' Run this when cached copies of process-related data must not be served again. A DataLayer
	''' member that caches data but has no Clear line here keeps its old entries after this runs, so
	''' a new cached member needs its own line added.
	''' </summary>
	Public Shared Sub ExpireProcessRelatedCache()

		' QuestionScreen is a separate member from TaxReturn_QuestionScreen further down, and both
		' lists are emptied. Clearing only one would leave the other serving earlier entries.
		DataLayer.QuestionScreen.CacheItemList.Clear()
		DataLayer.TaxReturn_AdvanceChildTaxCredit.CacheItemList.Clear()
		DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear()
		DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear()

		' Each line touches only its own member's list and none reads another list. The result
		' does not depend on order, except for which lists are already empty if a Clear throws
		' partway.
		DataLayer.TaxReturn_BankAccount.CacheItemList.Clear()
		DataLayer.TaxReturn_BFR.CacheItemList.Clear()
		DataLayer.TaxReturn_CapitalGainProperty.CacheItemList.Clear()
		DataLayer.TaxReturn_CapitalGainPropertyImprovement.CacheItemList.Clear()
		DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear()
		DataLayer.TaxReturn_Client.CacheItemList.Clear()
		DataLayer.TaxReturn_CorrespondenceAddress.CacheItemList.Clear()
		DataLayer.TaxReturn_DateLeftUS.CacheItemList.Clear()
		DataLayer.TaxReturn_Dependent.CacheItemList.Clear()
		DataLayer.TaxReturn_DependentExpense.CacheItemList.Clear()
		DataLayer.TaxReturn_EducationExpense.CacheItemList.Clear()
		DataLayer.TaxReturn_Expenses.CacheItemList.Clear()
		DataLayer.TaxReturn_FATCAAsset.CacheItemList.Clear()
		DataLayer.TaxReturn_FBAR.CacheItemList.Clear()

		DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear()
		DataLayer.TaxReturn_FEIE.CacheItemList.Clear()
		DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear()
		DataLayer.TaxReturn_Gift.CacheItemList.Clear()
		DataLayer.TaxReturn_Health.CacheItemList.Clear()
		DataLayer.TaxReturn_HomeHistory.CacheItemList.Clear()
		DataLayer.TaxReturn_Household.CacheItemList.Clear()
		DataLayer.TaxReturn_HSAContribution.CacheItemList.Clear()
		DataLayer.TaxReturn_HSADistribution.CacheItemList.Clear()
		DataLayer.TaxReturn_IPPIN.CacheItemList.Clear()
		DataLayer.TaxReturn_IRAAccount.CacheItemList.Clear()
		DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
		DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
		DataLayer.TaxReturn_IRSStimulusPayment.CacheItemList.Clear()
		DataLayer.TaxReturn_ISA.CacheItemList.Clear()
		DataLayer.TaxReturn_LastTaxFileYear.CacheItemList.Clear()
		DataLayer.TaxReturn_LifeInsurance.CacheItemList.Clear()
		DataLayer.TaxReturn_MaritalStatus.CacheItemList.Clear()
		DataLayer.TaxReturn_Nationality.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSCapitalGainNonProperty.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSCompany.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSEmployerPension.CacheItemList.Clear()


		DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSEmploymentIncome.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSFund.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSInterest.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSPartnership.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSPrivatePension.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSSelfEmployment.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSTrust.CacheItemList.Clear()
		DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList.Clear()
		DataLayer.TaxReturn_OtherInfo.CacheItemList.Clear()
		DataLayer.TaxReturn_PFIC.CacheItemList.Clear()
		DataLayer.TaxReturn_PFICSale.CacheItemList.Clear()
		DataLayer.TaxReturn_PropertyExpense.CacheItemList.Clear()
		DataLayer.TaxReturn_PropertyImprovement.CacheItemList.Clear()
		DataLayer.TaxReturn_PropertyIncome.CacheItemList.Clear()
		DataLayer.TaxReturn_QualifiedHealthPlan.CacheItemList.Clear()
		' The screen, screen count and question set caches are cleared next to each other. A
		' change that drops one of these lines would leave that cache out of step with the others.
		DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
		DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
		DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
		DataLayer.TaxReturn_ResidentialAddress.CacheItemList.Clear()
		DataLayer.TaxReturn_SIPP.CacheItemList.Clear()
		DataLayer.TaxReturn_Start.CacheItemList.Clear()
		DataLayer.TaxReturn_StateFiling.CacheItemList.Clear()
		DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear()
		DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
		DataLayer.TaxReturn_USCapitalGainNonProperty.CacheItemList.Clear()
		DataLayer.TaxReturn_USCharityContribution.CacheItemList.Clear()
		DataLayer.TaxReturn_USDividend.CacheItemList.Clear()
		DataLayer.TaxReturn_USEmploymentIncome.CacheItemList.Clear()
		DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList.Clear()
		DataLayer.TaxReturn_USGovtPayment.CacheItemList.Clear()
		DataLayer.TaxReturn_USInterest.CacheItemList.Clear()
		DataLayer.TaxReturn_USPartnership.CacheItemList.Clear()
		DataLayer.TaxReturn_USProperty.CacheItemList.Clear()
		DataLayer.TaxReturn_USRetirement.CacheItemList.Clear()
		DataLayer.TaxReturn_USSelfEmployment.CacheItemList.Clear()
		DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear()
		DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear()


		DataLayer.TaxReturn_USStudentLoan.CacheItemList.Clear()
		DataLayer.TaxReturn_USTaxPaid.CacheItemList.Clear()
		DataLayer.TaxReturn_USTravel.CacheItemList.Clear()
		DataLayer.TaxReturn_USUnemploymentBenefit.CacheItemList.Clear()
		' TaxReturn_ValidQuestionSet is emptied as well as TaxReturn_QuestionSet above, since each
		' member has its own list.
		DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
		DataLayer.TaxReturn_VirtualCurrency.CacheItemList.Clear()
		DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()

		' Both caption members are cleared, the _All one and the _List one. Emptying only one
		' would leave the other holding its entries.
		DataLayer.TaxReturnTypeCaption_All.CacheItemList.Clear()
		DataLayer.TaxReturnTypeCaption_List.CacheItemList.Clear()

		' WinScreen is cleared last. Because the sub takes no lock across the sequence, a reader
		' on another thread during the earlier clears can still get WinScreen entries cached
		' before the call.
		DataLayer.WinScreen.CacheItemList.Clear()


	End Sub


End Class
End Namespace
