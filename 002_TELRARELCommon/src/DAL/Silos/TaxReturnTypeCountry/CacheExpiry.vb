Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TaxReturnTypeCountry
Public Class CacheExpiry

    ''' <summary>
    ''' Clears every Country entry, not only those for the saved country.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

        ' Use a related TaxReturnTypeCountry item to expire appropriate cache entries for the related Country parent (if any)
        RENNONOR.DataLayer.Country.CacheItemList _
            .Clear()

    End Sub

End Class
End Namespace
