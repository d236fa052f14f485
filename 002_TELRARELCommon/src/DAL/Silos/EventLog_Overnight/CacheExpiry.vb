Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.EventLog_Overnight
''' <summary>
''' Clears the cached lists that a change through EventLog_Overnight makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.EventLog_Overnight.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_AutoComplete.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_CCHClientExport.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_CCHTaxReturnExport.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_CCHTaxReturnImport.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_Complete.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_DeploymentList.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_InProgressList.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_List.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_Notes.CacheItemList.Clear()
    End Sub
End Class
End Namespace
