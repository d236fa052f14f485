Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.CCHTaxReturnImportLog

  Public Class CacheExpiry

    ''' <summary>
    ''' Clears this silo's cache and the IsSuppressed silo's cache, which hold the same log rows.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

      ' make sure to clear relevant cache and notify any listeners
      RENNONOR.DataLayer.CCHTaxReturnImportLog.CacheItemList.Clear()
      RENNONOR.DataLayer.CCHTaxReturnImportLog_IsSuppressed.CacheItemList.Clear()
    End Sub

  End Class

End Namespace
