Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.LoginSession_Overnight
''' <summary>
''' Clears the cached lists that a change through LoginSession_Overnight makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.LoginSession_Overnight.CacheItemList.Clear()
        RENNONOR.DataLayer.LoginSession.CacheItemList.Clear()
    End Sub
End Class
End Namespace
