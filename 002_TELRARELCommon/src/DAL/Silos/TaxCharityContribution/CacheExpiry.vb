Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxCharityContribution
''' <summary>
''' Clears the cached lists that a change through TaxCharityContribution makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireDeleteRelatedCache()
        RENNONOR.DataLayer.TaxCharityContribution.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList.Clear()
    End Sub

    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.TaxCharityContribution.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxCharityContribution_CodeGen.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxCharityContribution_List.CacheItemList.Clear()
        RENNONOR.DataLayer.TaxCharityContribution_SimpleList.CacheItemList.Clear()
    End Sub
End Class
End Namespace
