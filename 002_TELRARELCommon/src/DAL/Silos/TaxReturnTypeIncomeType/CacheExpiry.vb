' Empties the data layer's TaxReturnTypeIncomeType cache, so the next Get always queries the
' database.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturnTypeIncomeType
Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.TaxReturnTypeIncomeType.CacheItemList _
            .Clear()
    End Sub


End Class
End Namespace
