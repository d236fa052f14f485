' Empties a fixed set of in-memory cache lists held by the data layer in one shared call: the
' ExchangeRate list and a long run of Tax-prefixed lists. The class keeps no state of its own.
' Every effect goes through the CacheItemList member of each DataLayer entry named here. Callers
' pass nothing and need no instance.
Imports TELRAREL.Common.DAL.Helpers.Extensions
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace DAL.Silos.ExchangeRate_Commit
	''' <summary>
	''' It declares no fields and no constructor, so it carries nothing from one call to the next.
	''' </summary>
	Public Class CacheExpiry

		''' <summary>
		''' Clears the lists one after another with no branching or checks. The set is hard-coded,
		''' so a new DataLayer cache is expired by this routine only once a matching line is added
		''' below.
		''' </summary>
		Public Shared Sub ExpireProcessRelatedCache()


			' The exchange-rate cache is cleared first. After it come the Tax lists in
			' alphabetical order of their DataLayer names. No line here reads one list before
			' clearing another, so the order carries no dependency. If any call throws, the sub
			' stops at that point and every list on later lines keeps its entries. For example, a
			' NullReferenceException would be raised if a CacheItemList were Nothing.
			DataLayer.ExchangeRate.CacheItemList.Clear()
			' Most entity names recur in several variants, such as the base entry, _CodeGen,
			' _List, _SimpleList and US or NonUS forms. Each variant is cleared through its own
			' member access, so clearing the base entry does nothing to its variants here, and
			' every variant needs its own line.
			DataLayer.TaxAlimony.CacheItemList.Clear()
			DataLayer.TaxAlimony_CodeGen.CacheItemList.Clear()
			DataLayer.TaxAlimony_PaidList.CacheItemList.Clear()
			DataLayer.TaxAlimony_PaidSimpleList.CacheItemList.Clear()
			DataLayer.TaxAlimony_ReceivedList.CacheItemList.Clear()
			DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList.Clear()
			DataLayer.TaxDependentExpense.CacheItemList.Clear()
			DataLayer.TaxDependentExpense_CodeGen.CacheItemList.Clear()
			DataLayer.TaxDependentExpense_List.CacheItemList.Clear()
			DataLayer.TaxDependentExpense_SimpleList.CacheItemList.Clear()
			DataLayer.TaxDependentProvider.CacheItemList.Clear()
			DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear()
			DataLayer.TaxDependentProvider_List.CacheItemList.Clear()
			DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear()
			DataLayer.TaxDividend.CacheItemList.Clear()
			DataLayer.TaxDividend_CodeGen.CacheItemList.Clear()
			DataLayer.TaxDividend_NonUSList.CacheItemList.Clear()
			DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear()
			DataLayer.TaxDividend_USList.CacheItemList.Clear()
			DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear()
			DataLayer.TaxEmployer.CacheItemList.Clear()
			DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()
			DataLayer.TaxEmployer_List.CacheItemList.Clear()
			DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()
			DataLayer.TaxEmployment.CacheItemList.Clear()
			DataLayer.TaxEmployment_CodeGen.CacheItemList.Clear()
			DataLayer.TaxEmployment_List.CacheItemList.Clear()
			DataLayer.TaxEmployment_SimpleList.CacheItemList.Clear()
			DataLayer.TaxExpense.CacheItemList.Clear()
			DataLayer.TaxExpense_FEIEExpenseSimpleList.CacheItemList.Clear()
			DataLayer.TaxExpense_FEIEList.CacheItemList.Clear()
			DataLayer.TaxExpense_NonUSExpenseSimpleList.CacheItemList.Clear()
			DataLayer.TaxExpense_NonUSList.CacheItemList.Clear()
			DataLayer.TaxExpense_USExpenseSimpleList.CacheItemList.Clear()
			DataLayer.TaxExpense_USList.CacheItemList.Clear()
			DataLayer.TaxFBAR.CacheItemList.Clear()
			DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear()
			DataLayer.TaxFBAR_List.CacheItemList.Clear()
			DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear()
			DataLayer.TaxInterest.CacheItemList.Clear()
			DataLayer.TaxInterest_CodeGen.CacheItemList.Clear()
			DataLayer.TaxInterest_NonUSList.CacheItemList.Clear()
			DataLayer.TaxInterest_NonUSSimpleList.CacheItemList.Clear()
			DataLayer.TaxInterest_USList.CacheItemList.Clear()
			DataLayer.TaxInterest_USSimpleList.CacheItemList.Clear()
			DataLayer.TaxPayment.CacheItemList.Clear()
			DataLayer.TaxPayment_IRSList.CacheItemList.Clear()
			DataLayer.TaxPayment_IRSSimpleList.CacheItemList.Clear()
			DataLayer.TaxPayment_NonUSList.CacheItemList.Clear()
			DataLayer.TaxPayment_NonUSSimpleList.CacheItemList.Clear()
			DataLayer.TaxPayment_USEstimateCodeGen.CacheItemList.Clear()
			DataLayer.TaxPayment_USExtensionCodeGen.CacheItemList.Clear()
			DataLayer.TaxPayment_USStateList.CacheItemList.Clear()
			DataLayer.TaxPayment_USStatePriorYearBalanceCodeGen.CacheItemList.Clear()
			DataLayer.TaxPayment_USStateRefundCodeGen.CacheItemList.Clear()
			DataLayer.TaxPayment_USStateSimpleList.CacheItemList.Clear()
			DataLayer.TaxProperty.CacheItemList.Clear()
			DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
			DataLayer.TaxProperty_GridList.CacheItemList.Clear()
			DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
			DataLayer.TaxPropertyExpense.CacheItemList.Clear()
			DataLayer.TaxPropertyExpense_CodeGen.CacheItemList.Clear()
			DataLayer.TaxPropertyExpense_FullList.CacheItemList.Clear()
			DataLayer.TaxPropertyExpense_List.CacheItemList.Clear()
			DataLayer.TaxReturn.CacheItemList.Clear()
			DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
			DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
			DataLayer.TaxReturn_Expenses.CacheItemList.Clear()
			DataLayer.TaxReturn_FBARAsset.CacheItemList.Clear()
			DataLayer.TaxReturn_FEIEExpense.CacheItemList.Clear()
			DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
			DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
			DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
			DataLayer.TaxReturn_NonUSEmployment.CacheItemList.Clear()
			DataLayer.TaxReturn_NonUSSelfEmploymentExpense.CacheItemList.Clear()
			DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheItemList.Clear()
			DataLayer.TaxReturn_NonUSTaxPaid.CacheItemList.Clear()
			DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
			DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
			DataLayer.TaxReturn_USSelfEmploymentExpense.CacheItemList.Clear()
			DataLayer.TaxReturn_USSelfEmploymentVehicle.CacheItemList.Clear()
			DataLayer.TaxSelfEmployment.CacheItemList.Clear()
			DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()
			DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()
			DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()
			DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()
			DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()
			DataLayer.TaxSelfEmploymentExpense.CacheItemList.Clear()
			DataLayer.TaxSelfEmploymentExpense_NonUSList.CacheItemList.Clear()
			DataLayer.TaxSelfEmploymentExpense_NonUSSimpleList.CacheItemList.Clear()
			DataLayer.TaxSelfEmploymentExpense_OtherCodeGen.CacheItemList.Clear()
			DataLayer.TaxSelfEmploymentExpense_USList.CacheItemList.Clear()
			DataLayer.TaxSelfEmploymentExpense_USSimpleList.CacheItemList.Clear()
			DataLayer.TaxSelfEmploymentVehicle.CacheItemList.Clear()
			DataLayer.TaxSelfEmploymentVehicle_CodeGen.CacheItemList.Clear()
			DataLayer.TaxSelfEmploymentVehicle_NonUSList.CacheItemList.Clear()
			DataLayer.TaxSelfEmploymentVehicle_NonUSSimpleList.CacheItemList.Clear()
			DataLayer.TaxSelfEmploymentVehicle_USList.CacheItemList.Clear()
			DataLayer.TaxSelfEmploymentVehicle_USSimpleList.CacheItemList.Clear()
			' TopData_TaxReturn is cleared last and nothing follows it. So when the sub returns
			' without an exception, Clear has been called exactly once on every list named above.
			DataLayer.TopData_TaxReturn.CacheItemList.Clear()

		End Sub

	End Class
End Namespace
