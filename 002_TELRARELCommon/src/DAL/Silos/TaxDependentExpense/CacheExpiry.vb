Namespace DAL.Silos.TaxDependentExpense
''' <summary>
''' Clears every cache whose rows may include tax dependent expense data or figures built from it,
''' so the next Get refills them from the Db.
''' </summary>
Public Class CacheExpiry

	''' <summary>
	''' Save and delete clear the same set of caches. When a cache is added to or removed from one
	''' list, change the other to match.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()


		' Each call hands one data layer type's CacheItemList to Helpers.Extensions.Clear. The
		' calls run one after another, so an exception from any call ends the Sub and leaves the
		' lists after it uncleared.
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxDependentExpense.CacheItemList)
		' The CodeGen, List and SimpleList variants each have their own CacheItemList, so each
		' gets a call of its own rather than riding on the base TaxDependentExpense entry.
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList)
		' Provider and tax return caches are cleared along with the expense caches. Leaving one
		' out would let it keep serving data from before the change.
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList)
		' The provider group repeats the expense group's four variants, base, CodeGen, List and
		' SimpleList, so a new variant added to one group usually needs a line in the other.
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList)
		' The tax return group is the base TaxReturn list plus thirteen TaxReturn_ variants,
		' covering reports, consents, question screens and sets, and the send-ready check.
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList)
		' QuestionScreenCount is cleared alongside QuestionScreen, so the count is refilled in the
		' same pass as the screens it counts.
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList)
		' TopData_TaxReturn does not share the TaxReturn_ prefix, so a search by that prefix
		' misses it, yet it is part of this set and must stay in both methods.
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList)


	End Sub

	''' <summary>
	''' Matches ExpireSaveRelatedCache entry for entry.
	''' </summary>
	Public Shared Sub ExpireDeleteRelatedCache()


		' This method makes the same 23 Clear calls as ExpireSaveRelatedCache, in the same order.
		' Keeping the order identical lets the two lists be checked line by line.
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxDependentExpense.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxDependentExpense_CodeGen.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxDependentExpense_List.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxDependentExpense_SimpleList.CacheItemList)
		' The provider block starts here, four calls matching the save method's provider block.
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxDependentProvider.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList)
		' The tax return block starts here, fourteen calls in the same order as the save method.
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_DependentExpense.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList)
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList)
		' Last entry, paired with TopData_TaxReturn at the end of the save method. When a line is
		' added to either method, it should land in the same place in both so the counts stay
		' equal.
		Helpers.Extensions.Clear(Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList)


	End Sub

End Class
End Namespace
