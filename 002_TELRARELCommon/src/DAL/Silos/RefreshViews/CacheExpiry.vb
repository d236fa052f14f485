Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.RefreshViews
''' <summary>
''' Clears the cached lists that a change through RefreshViews makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.RefreshViews.CacheItemList.Clear()
    End Sub
End Class
End Namespace
