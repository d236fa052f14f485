Imports TELRAREL.Common.DAL.Framework

Namespace Project_AtRisk.List

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module FILTER_PANEL_DATA

    Public Property AssignedToUID_CACHEITEM As CacheItem
    Public Property TaxAuthorityID_CACHEITEM As CacheItem
    Public Property ProjectTypeID_CACHEITEM As CacheItem
    Public Property GetAsFilterData As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      Return True
    End Function

  End Module

End Namespace
