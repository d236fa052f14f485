Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.CurrencySeries
  ''' <summary>
  ''' Both methods drop every cached series regardless of key, on the list of
  ''' Helpers.RENNONOR.DataLayer.CurrencySeries. Any other API instance keeps its own list.
  ''' </summary>
  Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()
      Helpers.RENNONOR.DataLayer.CurrencySeries.CacheItemList.Clear
    End Sub

    Public Shared Sub ExpireDeleteRelatedCache()
      Helpers.RENNONOR.DataLayer.CurrencySeries.CacheItemList.Clear
    End Sub

  End Class
End Namespace
