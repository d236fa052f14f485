' Clears the caches that a TaxGift_FromPerson save can make stale: the gift lists in every
' direction, tax return question and screen data, and TSJType usage. Those caches then reload from
' the database on their next read.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxGift_FromPerson

Public Class CacheExpiry

    ''' <summary>
    ''' Called from the Finally block of Save whether or not the save succeeded. The list is fixed,
    ''' so a new cache that depends on gifts must be added here.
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
