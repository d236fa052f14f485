Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ErrorLog_Retry
''' <summary>
''' Clears the cached lists that a change through ErrorLog_Retry makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.ErrorLog_Retry.CacheItemList.Clear()
        RENNONOR.DataLayer.ErrorLog.CacheItemList.Clear()
        RENNONOR.DataLayer.ErrorLog_Overnight.CacheItemList.Clear()
        RENNONOR.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
        RENNONOR.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()
    End Sub
End Class
End Namespace
