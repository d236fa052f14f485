Imports TELRAREL.Common.DAL.Framework

Namespace Location.List

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module Grid_DATA

    Public Property CacheItem As CacheItem
    Public Property TimeZoneID_CACHEITEM As CacheItem
    Public Property DefaultWorkPatternID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing OrElse
        Not RENNONOR.DataLayer.Location.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      If TimeZoneID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.TimeZone.CacheExists(TimeZoneID_CACHEITEM.CacheItemID) OrElse
        TimeZoneID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        TimeZoneID_CACHEITEM = Nothing
        Return False
      End If
      If DefaultWorkPatternID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.WorkPattern.CacheExists(DefaultWorkPatternID_CACHEITEM.CacheItemID) OrElse
        DefaultWorkPatternID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        DefaultWorkPatternID_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
