Imports TELRAREL.Common.DAL.Framework

Namespace ProjectComplexityValue.List

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module Grid_DATA

    Public Property CacheItem As CacheItem
    Public Property ProjectComplexityTypeID_CACHEITEM As CacheItem
    Public Property ProjectComplexityID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing OrElse
        Not RENNONOR.DataLayer.ProjectComplexityValue.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      If ProjectComplexityTypeID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.ProjectComplexityType.CacheExists(ProjectComplexityTypeID_CACHEITEM.CacheItemID) OrElse
        ProjectComplexityTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        ProjectComplexityTypeID_CACHEITEM = Nothing
        Return False
      End If
      If ProjectComplexityID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.ProjectComplexity.CacheExists(ProjectComplexityID_CACHEITEM.CacheItemID) OrElse
        ProjectComplexityID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        ProjectComplexityID_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
