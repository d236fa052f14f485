' Drops cached read results after a rental-period record is saved or deleted, by clearing the
' CacheItemList of each listed reader so that later reads cannot return the older entries. Both
' methods are called on their own, with no shared state or required order.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace DAL.Silos.TaxCapitalGainPropertyRentalPeriod
Public Class CacheExpiry

   ''' <summary>
   ''' Called after a save. Besides the three rental-period readers, it also clears six tax-return
   ''' caches, so those are rebuilt on their next read too.
   ''' </summary>
   Public Shared Sub ExpireSaveRelatedCache()

      RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()

   End Sub

   ''' <summary>
   ''' Clears the same nine lists as ExpireSaveRelatedCache, in the same order, so a delete
   ''' invalidates exactly what a save does.
   ''' </summary>
   Public Shared Sub ExpireDeleteRelatedCache()

      RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_List.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxCapitalGainPropertyRentalPeriod_SimpleList.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_CapitalGainPropertyRentalPeriod.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()

   End Sub

End Class
End Namespace
