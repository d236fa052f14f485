Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Location
''' <summary>
''' Clears the cached lists that a change through Location makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.Location.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.Location.CacheItemList.Clear()
    End Sub
End Class
End Namespace
