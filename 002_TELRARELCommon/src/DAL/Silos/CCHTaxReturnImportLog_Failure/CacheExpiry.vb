' Empties the whole cache of the import log and IsSuppressed silos, forcing their next reads from
' the database.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.CCHTaxReturnImportLog_Failure

  Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()

      RENNONOR.DataLayer.CCHTaxReturnImportLog.CacheItemList.Clear()

      RENNONOR.DataLayer.CCHTaxReturnImportLog_IsSuppressed.CacheItemList.Clear()

    End Sub

  End Class

End Namespace
