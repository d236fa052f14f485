' Empties the cache lists of every data-layer object whose contents can change when a
' gift-to-person record is saved. It is called from the Finally in API.Save, so it runs whether
' the save succeeded or failed.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxGift_ToPerson
Public Class CacheExpiry

    ''' <summary>
    ''' Whole lists are cleared, not single entries, so all cached rows for these objects are
    ''' dropped. Any further object that depends on gift data needs its own Clear call here to avoid
    ''' serving stale rows.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
        ' When a TaxGift_ToPerson is saved, delete the related object caches if they exist.
        RENNONOR.DataLayer.TaxGift.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxGift_CodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxGift_FromCorpList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxGift_FromCorpSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxGift_FromPersonList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxGift_FromPersonSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxGift_ToPersonList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxGift_ToPersonSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxGift_TSJTypeCodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_Gift.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_QuestionScreen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_QuestionScreenCount.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_QuestionSet.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_ValidQuestionSet.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_WinScreenList.CacheItemList.Clear()
        RENNONOR.DataLayer.TSJType_Usage.CacheItemList.Clear()
    End Sub

End Class
End Namespace
