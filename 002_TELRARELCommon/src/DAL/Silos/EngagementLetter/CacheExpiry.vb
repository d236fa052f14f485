' Empties the cached results of seven APIs reached through RENNONOR.DataLayer, this silo's own
' EngagementLetter cache among them, so the next read of each goes to the database.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.EngagementLetter
Public Class CacheExpiry
    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.ClientPrice.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientPrice_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ClientPrice_PrevYear.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear()
    End Sub
End Class
End Namespace
