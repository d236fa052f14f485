Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.CCHProjectMigration
''' <summary>
''' Clears the cached lists that a change through CCHProjectMigration makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.CCHProjectMigration.CacheItemList.Clear()
    End Sub
End Class
End Namespace
