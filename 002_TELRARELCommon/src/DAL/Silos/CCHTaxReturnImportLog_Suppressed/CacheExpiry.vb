' Empties the cache item lists of the CCHTaxReturnImportLog and CCHTaxReturnImportLog_IsSuppressed
' data layers after the suppression process runs, so none of their entries outlive it.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.CCHTaxReturnImportLog_Suppressed
    Public Class CacheExpiry
        Public Shared Sub ExpireProcessRelatedCache()
            RENNONOR.DataLayer.CCHTaxReturnImportLog.CacheItemList.Clear()
            RENNONOR.DataLayer.CCHTaxReturnImportLog_IsSuppressed.CacheItemList.Clear()
        End Sub
    End Class
End Namespace
