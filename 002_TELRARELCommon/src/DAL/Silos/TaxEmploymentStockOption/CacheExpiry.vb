' Clears the in-memory cache lists that a TaxEmploymentStockOption delete can make stale. These
' are this entity's own list, its US and non-US list views, and the tax return views covering
' stock options, US employment income, question screens, question sets and screen lists. After a
' call, reads through any of these data layers find no cached entry and query again.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.TaxEmploymentStockOption
	Public Class CacheExpiry

#Region "ExpireDeleteRelatedCache"
		''' <summary>
		''' Called from the Finally of API.Delete, so it runs after every delete attempt, including
		''' failed ones.
		''' </summary>
		Public Shared Sub ExpireDeleteRelatedCache()
			RENNONOR.DataLayer.TaxEmploymentStockOption.CacheItemList.Clear()

			' TaxEmploymentStockOption_NonUSList
			RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSList.CacheItemList.Clear()
			' TaxEmploymentStockOption_NonUSSimpleList
			RENNONOR.DataLayer.TaxEmploymentStockOption_NonUSSimpleList.CacheItemList.Clear()
			' TaxEmploymentStockOption_USList
			RENNONOR.DataLayer.TaxEmploymentStockOption_USList.CacheItemList.Clear()
			' TaxEmploymentStockOption_USSimpleList
			RENNONOR.DataLayer.TaxEmploymentStockOption_USSimpleList.CacheItemList.Clear()

			' TaxReturn_NonUSEmploymentStockOption
			RENNONOR.DataLayer.TaxReturn_NonUSEmploymentStockOption.CacheItemList.Clear()
			' TaxReturn_QuestionScreen
			RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
			' TaxReturn_QuestionScreenCount
			RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
			' TaxReturn_QuestionSet
			RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
			' TaxReturn_USEmploymentIncome
			RENNONOR.DataLayer.TaxReturn_USEmploymentIncome.CacheItemList.Clear()
			' TaxReturn_USEmploymentStockOption
			RENNONOR.DataLayer.TaxReturn_USEmploymentStockOption.CacheItemList.Clear()
			' TaxReturn_ValidQuestionSet
			RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
			' TaxReturn_WinScreenList
			RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
		End Sub

#End Region

	End Class

End Namespace
