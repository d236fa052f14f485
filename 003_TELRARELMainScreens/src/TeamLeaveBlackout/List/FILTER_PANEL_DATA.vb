Imports TELRAREL.Common.DAL.Framework

Namespace TeamLeaveBlackout.List

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module FILTER_PANEL_DATA

    Public Property FilterLeaveYear_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      If FilterLeaveYear_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.CalendarYear.CacheExists(FilterLeaveYear_CACHEITEM.CacheItemID) OrElse
        FilterLeaveYear_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        FilterLeaveYear_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
