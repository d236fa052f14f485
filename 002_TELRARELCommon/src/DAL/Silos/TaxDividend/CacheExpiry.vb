' Empties the cached result lists of the TaxDividend data-layer API and fourteen related APIs.
' Where an API's Get finds no matching cached item, as in TaxDividend_CodeGen, it queries the
' database again, so clearing these lists keeps a later Get from returning rows cached before a
' change.
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxDividend

	Public Class CacheExpiry

		''' <summary>
		''' Each Clear touches only its own API's list, so the order of the calls does not matter
		''' and a new related cache only needs one more line here.
		''' </summary>
		Public Shared Sub ExpireDeleteRelatedCache()

			Helpers.RENNONOR.DataLayer.TaxDividend.CacheItemList.Clear
			Helpers.RENNONOR.DataLayer.TaxDividend_CodeGen.CacheItemList.Clear
			Helpers.RENNONOR.DataLayer.TaxDividend_NonUSList.CacheItemList.Clear
			Helpers.RENNONOR.DataLayer.TaxDividend_NonUSSimpleList.CacheItemList.Clear
			Helpers.RENNONOR.DataLayer.TaxDividend_USList.CacheItemList.Clear
			Helpers.RENNONOR.DataLayer.TaxDividend_USSimpleList.CacheItemList.Clear
			Helpers.RENNONOR.DataLayer.TaxReturn_NonUSDividend.CacheItemList.Clear
			Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear
			Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear
			Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear
			Helpers.RENNONOR.DataLayer.TaxReturn_USDividend.CacheItemList.Clear
			Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear
			Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear
			Helpers.RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear
			Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear

		End Sub

	End Class

End Namespace
