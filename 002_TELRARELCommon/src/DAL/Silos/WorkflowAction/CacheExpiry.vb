Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.WorkflowAction
''' <summary>
''' Clears the cached lists that a change through WorkflowAction makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.WorkflowAction.CacheItemList.Clear()
        RENNONOR.DataLayer.WorkflowAction_Refresh.CacheItemList.Clear()
        RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.WorkflowAction.CacheItemList.Clear()
        RENNONOR.DataLayer.WorkflowAction_Refresh.CacheItemList.Clear()
        RENNONOR.DataLayer.WorkflowAction_SimpleList.CacheItemList.Clear()
    End Sub
End Class
End Namespace
