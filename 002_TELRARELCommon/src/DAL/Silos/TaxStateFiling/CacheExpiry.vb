Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxStateFiling
  Public Class CacheExpiry
    ''' <summary>
    ''' Call after a state filing is saved. Each of the eleven lines empties one silo's cache list,
    ''' so later reads of those silos find no cached entry and must fetch again.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
      Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear()
      ' Empties the list that TaxStateFiling_List.API.Get searches; with nothing left to match,
      ' its next call runs the stored procedure.
      Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
    End Sub
    ''' <summary>
    ''' Call after a state filing is deleted. Clears the same eleven lists as
    ''' ExpireSaveRelatedCache, so a save and a delete invalidate identical sets of cached results.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
      Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_StateFiling.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_StateFilingIdentity.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxStateFiling.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxStateFiling_List.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TaxStateFiling_SimpleList.CacheItemList.Clear()
      Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
    End Sub
  End Class
End Namespace
