' Empties the cached item lists of seven client price, engagement letter and project price silos,
' discarding every result they held before the insert process ran.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ProjectPrice_Insert

Public Class CacheExpiry

  Public Shared Sub ExpireProcessRelatedCache()

    RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
    RENNONOR.DataLayer.ClientPrice_PrevYear.CacheItemList.Clear()
    RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear()
    RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear()
    RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear()
    RENNONOR.DataLayer.ProjectPrice.CacheItemList.Clear()

  End Sub

End Class
End Namespace
