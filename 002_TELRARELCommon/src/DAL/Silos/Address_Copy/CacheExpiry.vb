Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Address_Copy
''' <summary>
''' Clears the cached lists that a change through Address_Copy makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.Address_Copy.CacheItemList.Clear()
        RENNONOR.DataLayer.Address.CacheItemList.Clear()
        RENNONOR.DataLayer.Address_DeleteOrphans.CacheItemList.Clear()
    End Sub
End Class
End Namespace
