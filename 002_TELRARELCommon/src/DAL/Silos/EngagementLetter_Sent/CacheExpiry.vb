Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.EngagementLetter_Sent
''' <summary>
''' Clears the cached lists that a change through EngagementLetter_Sent makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.EngagementLetter_Sent.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_Accepted.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_Declined.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_IsTermsEmailRequired.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_List.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_NotRequired.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_ReadyToSend.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.EngagementLetter_TermsSent.CacheItemList.Clear()
    End Sub
End Class
End Namespace
