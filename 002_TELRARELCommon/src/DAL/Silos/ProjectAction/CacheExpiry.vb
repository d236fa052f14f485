Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ProjectAction
''' <summary>
''' Clears the cached lists that a change through ProjectAction makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.ProjectAction.CacheItemList.Clear()
        RENNONOR.DataLayer.ProjectAction_List.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.ProjectAction.CacheItemList.Clear()
        RENNONOR.DataLayer.ProjectAction_List.CacheItemList.Clear()
    End Sub
End Class
End Namespace
