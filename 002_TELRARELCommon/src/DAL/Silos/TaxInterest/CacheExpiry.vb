' Clears in-memory query caches for tax interest data and the tax return, question screen and TSJ
' type lists that come from the same data. ExpireDeleteRelatedCache empties each listed data-layer
' entry's CacheItemList. Because every Get looks only at that list before going to the database,
' the next request for any cleared entry reloads fresh rows. ExpireSaveRelatedCache has an empty
' body, so a save leaves every cache in place.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxInterest
Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()

    End Sub

    ''' <summary>
    ''' Empties all fifteen lists, including TopData_TaxReturn and TSJType_Usage, so the next Get on
    ''' any of them misses the cache and queries again.
    ''' </summary>
    Public Shared Sub ExpireDeleteRelatedCache()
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
