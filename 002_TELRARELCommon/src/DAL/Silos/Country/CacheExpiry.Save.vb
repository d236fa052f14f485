Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.Country
  ''' <summary>
  ''' Expires the caches that hold country rows after a country is saved.
  ''' </summary>
  Partial Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()
      RENNONOR.DataLayer.Country.CacheItemList.Clear()
      RENNONOR.DataLayer.TaxReturnTypeCountry.CacheItemList.Clear()
    End Sub

  End Class
End Namespace
