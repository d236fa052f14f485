' Clears the cached DBUser_Search and ProjectTypeEfficiency results reached through
' RENNONOR.DataLayer; API calls one method after each save and the other after each delete,
' whatever the outcome.
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.ProjectTypeEfficiency
    Public Class CacheExpiry
        Public Shared Sub ExpireSaveRelatedCache()
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectTypeEfficiency.CacheItemList.Clear()
        End Sub

        Public Shared Sub ExpireDeleteRelatedCache()
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()
            TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectTypeEfficiency.CacheItemList.Clear()
        End Sub

    End Class
End Namespace
