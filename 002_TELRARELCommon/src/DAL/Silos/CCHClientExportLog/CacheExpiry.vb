' Empties the cached result lists of CCHClientExportLog and four related event-log silos, so each
' one's next Get reads the database; API.Save calls this in Finally, so it runs whether or not the
' save succeeded.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.CCHClientExportLog

Public Class CacheExpiry

	''' <summary>
	''' Expires the CCHClientExportLog Cache
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		RENNONOR.DataLayer.CCHClientExportLog.CacheItemList.Clear()
		RENNONOR.DataLayer.CCHClientExportLog_EmailNotificationList.CacheItemList.Clear()
		RENNONOR.DataLayer.EventLog_CCHClientExport.CacheItemList.Clear()
		RENNONOR.DataLayer.EventLog_CCHTaxReturnExport.CacheItemList.Clear()
		RENNONOR.DataLayer.EventLog_CCHTaxReturnImport.CacheItemList.Clear()
	End Sub

End Class

End Namespace
