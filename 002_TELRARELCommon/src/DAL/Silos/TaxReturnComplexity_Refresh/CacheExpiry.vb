Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturnComplexity_Refresh
''' <summary>
''' Clears the cached lists that a change through TaxReturnComplexity_Refresh makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.TaxReturnComplexity_Refresh.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxReturnComplexity.CacheItemList.Clear()
    End Sub
End Class
End Namespace
