Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_NonUSSelfEmploymentVehicle.Editor

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module SCREENDATA

    Public Property CacheItem As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing OrElse Not RENNONOR.DataLayer.TaxReturn_NonUSSelfEmploymentVehicle.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
