Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxCapitalGainProperty
''' <summary>
''' Clears the cached lists that a change through TaxCapitalGainProperty makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.TaxCapitalGainProperty.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxCapitalGainProperty_CodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxCapitalGainProperty_List.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheItemList.Clear()
    End Sub
End Class
End Namespace
