Imports TELRAREL.Common.DAL.Framework

Namespace TeamHoliday.List

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module FILTER_PANEL_DATA

    Public Property HolidayYear_CACHEITEM As CacheItem
    Public Property LocationID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      If HolidayYear_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.CalendarYear.CacheExists(HolidayYear_CACHEITEM.CacheItemID) OrElse
        HolidayYear_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        HolidayYear_CACHEITEM = Nothing
        Return False
      End If
      If LocationID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) OrElse
        LocationID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        LocationID_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
