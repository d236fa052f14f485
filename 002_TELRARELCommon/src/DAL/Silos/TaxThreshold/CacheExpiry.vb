' Discards cached query results after a tax threshold row is saved or deleted, so the next read of
' any dependent data goes back to the database instead of returning stale rows. Both routines
' empty the CacheItemList of the same 23 data-layer caches, in the same order. These caches cover
' calendar years, dependents, gifts, tax returns with their reports, consents and question sets,
' thresholds, caption helpers and tax-year return lists.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxThreshold
Public Class CacheExpiry

	''' <summary>
	''' Runs after a save and clears each listed cache completely, not just the entries for the
	''' changed ID, so every cached row that may depend on thresholds is fetched again. A new cache
	''' that reads threshold data has to be added here and in the delete routine.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		RENNONOR.DataLayer.CalendarYear.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxDependent.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxDependent_CodeGen.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxDependent_List.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxDependent_SimpleList.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
		' The caption helper cache is cleared together with the threshold cache because it holds
		' threshold captions per calendar year until they expire.
		RENNONOR.DataLayer.TaxThreshold.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxThreshold_CaptionHelper.CacheItemList.Clear()
    	RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList.Clear()
		RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
    End Sub

	''' <summary>
	''' Clears exactly the same caches as the save routine; a cache added to only one list would
	''' stay stale after the other kind of change.
	''' </summary>
	Public Shared Sub ExpireDeleteRelatedCache()
		RENNONOR.DataLayer.CalendarYear.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxDependent.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxDependent_CodeGen.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxDependent_List.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxDependent_SimpleList.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_DataSubmissionReport.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_DataSubmissionReportRequired.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_FrontloadChecklistReport.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_IRSConsent1.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_IRSConsent2.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_ReadyToSendToCCH.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_TermsConsent.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxThreshold.CacheItemList.Clear()
		RENNONOR.DataLayer.TaxThreshold_CaptionHelper.CacheItemList.Clear()
    	RENNONOR.DataLayer.TaxYear_AddTaxReturnList.CacheItemList.Clear()
		RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
	End Sub


End Class

End Namespace
