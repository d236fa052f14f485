Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.DBUserRoleSecurity_Refresh
''' <summary>
''' Clears the cached lists that a change through DBUserRoleSecurity_Refresh makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.DBUserRoleSecurity_Refresh.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUserRoleSecurity.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUserRoleSecurity_IsFullAccess.CacheItemList.Clear()
        RENNONOR.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear()
    End Sub
End Class
End Namespace
