Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxHousehold
  ''' <summary>
  ''' Clears the shared query caches so the next read of household or tax-return data reloads it
  ''' from the database and does not serve rows from before a change.
  ''' </summary>
  Public Class CacheExpiry

    ''' <summary>
    ''' Clears all tables from the dataset, except those that can be expected to be unaffected by
    ''' a save. 
    ''' </summary>
    ''' <remarks>Should be called at the start of any data save method (Insert, Update, Delete, etc.)
    ''' </remarks>
    Public Shared Sub ExpireSaveRelatedCache()
      ' Each list is emptied at once rather than waiting for expiry, so no reader gets rows loaded
      ' before the save.
      Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxReturn_Household.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
    End Sub

    ''' <summary>
    ''' Clears all related tables from the dataset.
    ''' </summary>
    ''' <remarks>Should be called at the start of any data delete method (TaxHousehold_Delete, etc.)
    ''' </remarks>
    Public Shared Sub ExpireDeleteRelatedCache()
      ' Clears the same set of lists as the save path, so deletes and saves invalidate identical
      ' caches.
      Common.Helpers.RENNONOR.DataLayer.TaxHousehold.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxHousehold_CodeGen.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxHousehold_List.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxHousehold_SimpleList.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxReturn_Household.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
      Common.Helpers.RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
    End Sub

  End Class
End Namespace
