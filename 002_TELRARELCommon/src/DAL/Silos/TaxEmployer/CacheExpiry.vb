Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxEmployer
''' <summary>
''' Clears the cached lists that a change through TaxEmployer makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.TaxEmployer.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxEmployer_CodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxEmployer_List.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheItemList.Clear()
    End Sub
End Class
End Namespace
