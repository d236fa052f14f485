' Empties the shared TaxReturnTypeTaxPeriod cache list so that the next Get queries the database
' again.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturnTypeTaxPeriod
Public Class CacheExpiry
    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.TaxReturnTypeTaxPeriod.CacheItemList.Clear()
    End Sub  ' ExpireSaveRelatedCache

End Class  ' CacheExpiry
End Namespace
