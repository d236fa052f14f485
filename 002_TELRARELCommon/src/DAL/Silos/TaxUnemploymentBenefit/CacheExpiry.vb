' Clears the in-memory cache lists of ten data-layer silos tied to unemployment benefits and tax
' return question screens, dropping every cached entry in each. Both methods clear the same ten
' lists in the same order, one method for a save and one for a delete.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers.Extensions

Namespace DAL.Silos.TaxUnemploymentBenefit
Public Class CacheExpiry

	''' <summary>
	''' Clear removes entries for every ID, not just the record that was saved, so the next read of
	''' any of these silos must reload its data.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear()
		RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
	End Sub

	''' <summary>
	''' Clears the same ten lists as ExpireSaveRelatedCache, but the two lists are kept separately,
	''' so a silo added to one is not cleared by the other.
	''' </summary>
	Public Shared Sub ExpireDeleteRelatedCache()
		RENNONOR.DataLayer.TaxReturn_NonUSUnemploymentBenefit.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxUnemploymentBenefit.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxUnemploymentBenefit_List.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxUnemploymentBenefit_SimpleList.CacheItemList.Clear()
		RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
	End Sub

End Class
End Namespace
