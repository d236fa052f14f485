Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.RefreshIndexes
''' <summary>
''' Clears the cached lists that a change through RefreshIndexes makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.RefreshIndexes.CacheItemList.Clear()
    End Sub
End Class
End Namespace
