' Holds the list of in-memory caches that a corporate gift save can make stale, so API.Save can
' empty them all with one call after each save attempt.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.TaxGift_FromCorp
Public Class CacheExpiry

    ''' <summary>
    ''' Clears every listed cache no matter which record changed. A new list that reads gift, tax
    ''' return question or TSJ type data needs a line here, or it keeps serving data from before the
    ''' save.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()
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
