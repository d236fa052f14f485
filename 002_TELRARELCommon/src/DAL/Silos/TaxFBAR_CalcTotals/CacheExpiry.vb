Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxFBAR_CalcTotals
''' <summary>
''' Clears the cached lists that a change through TaxFBAR_CalcTotals makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.TaxFBAR_CalcTotals.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxFBAR.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxFBAR_CodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxFBAR_List.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxFBAR_SimpleList.CacheItemList.Clear()
    End Sub
End Class
End Namespace
