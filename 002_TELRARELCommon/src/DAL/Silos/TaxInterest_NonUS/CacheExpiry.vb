' Empties the cached results of a set of DataLayer lists and lookups that show tax interest or
' related tax return data, so later reads cannot be served from before a save.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxInterest_NonUS
Public Class CacheExpiry
  ''' <summary>
  ''' Save calls this from its inner Finally, so it runs after both successful and failed saves.
  ''' </summary>
  Public Shared Sub ExpireSaveRelatedCache()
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
End Class
End Namespace
