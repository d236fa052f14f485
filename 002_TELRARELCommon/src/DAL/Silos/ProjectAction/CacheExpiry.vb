Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.ProjectAction
''' <summary>
''' Clears the cached lists that a change through ProjectAction makes stale: its own, those of the silos that
''' share its name, and the project's.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.ProjectAction.CacheItemList.Clear()
        RENNONOR.DataLayer.ProjectAction_List.CacheItemList.Clear()
        ' An action moves the project (status, assignee, team role) and may add a quality to do.
        RENNONOR.DataLayer.Project.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_ChildList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_FileholderList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_RelatedList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()
        RENNONOR.IsRefreshMenuCount = True
        RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.ProjectAction.CacheItemList.Clear()
        RENNONOR.DataLayer.ProjectAction_List.CacheItemList.Clear()
        ' An action moves the project (status, assignee, team role) and may add a quality to do.
        RENNONOR.DataLayer.Project.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_ChildList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_FileholderList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_List.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_RelatedList.CacheItemList.Clear()
        RENNONOR.DataLayer.Project_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.ProjectQuality_Count.CacheItemList.Clear()
        RENNONOR.IsRefreshMenuCount = True
        RENNONOR.DataLayer.ProjectQuality_List.CacheItemList.Clear()
        RENNONOR.DataLayer.ProjectQuality_ToDoList.CacheItemList.Clear()
    End Sub
End Class
End Namespace
