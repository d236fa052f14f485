' Empties the in-memory cache lists of this silo and of fourteen other silos listed below, so the
' next lookup in each finds nothing cached.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Namespace DAL.Silos.TaxAlimony
	Public Class CacheExpiry

		''' <summary>
		''' Called from the Finally block of Delete, so clearing happens whether or not the delete
		''' succeeded. Each list is emptied whole, not pruned.
		''' </summary>
		Public Shared Sub ExpireDeleteRelatedCache()

			RENNONOR.DataLayer.TaxAlimony.CacheItemList.Clear()

			RENNONOR.DataLayer.TaxAlimony_CodeGen.CacheItemList.Clear()
			RENNONOR.DataLayer.TaxAlimony_PaidList.CacheItemList.Clear()
			RENNONOR.DataLayer.TaxAlimony_PaidSimpleList.CacheItemList.Clear()
			RENNONOR.DataLayer.TaxAlimony_ReceivedList.CacheItemList.Clear()
			RENNONOR.DataLayer.TaxAlimony_ReceivedSimpleList.CacheItemList.Clear()
			RENNONOR.DataLayer.TaxReturn_AlimonyPaid.CacheItemList.Clear()
			RENNONOR.DataLayer.TaxReturn_AlimonyReceived.CacheItemList.Clear()
			RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
			RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
			RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
			RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
			RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
			RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
			RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()

		End Sub

	End Class

End Namespace
