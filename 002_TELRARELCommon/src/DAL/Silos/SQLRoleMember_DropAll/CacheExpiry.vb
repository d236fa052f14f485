Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.SQLRoleMember_DropAll
''' <summary>
''' Clears the cached lists that a change through SQLRoleMember_DropAll makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.SQLRoleMember_DropAll.CacheItemList.Clear()
        RENNONOR.DataLayer.SQLRoleMember_AddAll.CacheItemList.Clear()
    End Sub
End Class
End Namespace
