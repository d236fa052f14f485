Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxDependentProvider
''' <summary>
''' Clears the cached lists that a change through TaxDependentProvider makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxDependentProvider_TSJTypeCodeGen.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.TaxDependentProvider.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxDependentProvider_CodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxDependentProvider_List.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxDependentProvider_SimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxDependentProvider_TSJTypeCodeGen.CacheItemList.Clear()
    End Sub
End Class
End Namespace
