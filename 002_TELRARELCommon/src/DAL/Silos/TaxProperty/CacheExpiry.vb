Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxProperty
''' <summary>
''' Clears the cached lists that a change through TaxProperty makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.TaxProperty.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxProperty_CodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxProperty_GridList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxProperty_SimpleList.CacheItemList.Clear()
    End Sub
End Class
End Namespace
