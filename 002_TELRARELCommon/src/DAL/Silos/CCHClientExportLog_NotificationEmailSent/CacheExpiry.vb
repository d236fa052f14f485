' ExpireProcessRelatedCache empties the cache lists of five DataLayer silos, and the
' NotificationEmailSent Execute calls it after every run.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.CCHClientExportLog_NotificationEmailSent

Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        ' Clear removes all cached items, so the next read of each silo has nothing cached to use.
        RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear()
        RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_CCHClientExport.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_CCHTaxReturnExport.CacheItemList.Clear()
        RENNONOR.DataLayer.EventLog_CCHTaxReturnImport.CacheItemList.Clear()
    End Sub
End Class

End Namespace
