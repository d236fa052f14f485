' Empties the cache lists of the tax-interest entity and of every related tax-return view, so
' later reads cannot return data from before a save. Save calls it in its Finally block, so the
' clearing happens after every save attempt.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxInterest_US
  Public Class CacheExpiry

#Region " Shared Methods "

#Region " Saving related Caches "

    ''' <summary>
    ''' Every listed cache is cleared in full, whichever record changed, so all of these views are
    ''' refetched on next use.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

      'Entity
      RENNONOR.DataLayer.TaxInterest.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxInterest_CodeGen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxInterest_NonUSList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxInterest_NonUSSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxInterest_USList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxInterest_USSimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_NonUSInterest.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_USInterest.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
      RENNONOR.DataLayer.TopData_TaxReturn.CacheItemList.Clear()
      RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()

    End Sub

#End Region

#End Region

  End Class
End Namespace
