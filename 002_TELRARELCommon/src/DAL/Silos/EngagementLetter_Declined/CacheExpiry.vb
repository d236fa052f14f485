' Empties the listed engagement letter and client price caches after a declined letter is
' processed. Later Get calls on those silos then go to the database instead of returning rows that
' may be stale.
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.EngagementLetter_Declined
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        'Caches which may be impacted by EngagementLetter_Processing.usp_ProcessEngagementLetter_Declined
        Common.Helpers.RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.ClientPrice_PrevYear.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear()
        Common.Helpers.RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear()
    End Sub

End Class
End Namespace
