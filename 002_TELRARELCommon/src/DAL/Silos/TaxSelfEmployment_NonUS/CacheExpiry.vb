Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxSelfEmployment_NonUS
''' <summary>
''' Clears the cached lists that a change through TaxSelfEmployment_NonUS makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.TaxSelfEmployment_NonUS.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmployment.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmployment_CodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmployment_NonUSList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmployment_NonUSSimpleList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmployment_US.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmployment_USList.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxSelfEmployment_USSimpleList.CacheItemList.Clear()
    End Sub
End Class
End Namespace
