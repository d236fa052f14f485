Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturnFile
''' <summary>
''' Clears the cached lists that a change through TaxReturnFile makes stale: its own and those of the
''' tax return that count its files (TaxReturn_Simple, TaxReturn).
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.TaxReturnFile.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.TaxReturnFile.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn_Simple.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturn.CacheItemList.Clear()
    End Sub
End Class
End Namespace
