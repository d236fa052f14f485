Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.LegacyProject_CanNotBeConverted
''' <summary>
''' Clears the cached lists that a change through LegacyProject_CanNotBeConverted makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.LegacyProject_CanNotBeConverted.CacheItemList.Clear()
        RENNONOR.DataLayer.LegacyProject.CacheItemList.Clear()
        RENNONOR.DataLayer.LegacyProject_List.CacheItemList.Clear()
    End Sub
End Class
End Namespace
