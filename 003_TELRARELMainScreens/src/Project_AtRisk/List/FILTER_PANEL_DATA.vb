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
    ''' <summary>
    ''' The filter source the grid tab is refreshed with (passed as the refresh's sender; the grid
    ''' reads its filters from these fields).
    ''' </summary>
    Public Function GetAsFilterData(fields As Fields) As Fields
      Return fields
    End Function

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      If AssignedToUID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(AssignedToUID_CACHEITEM.CacheItemID) OrElse
        AssignedToUID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        AssignedToUID_CACHEITEM = Nothing
        Return False
      End If
      If TaxAuthorityID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.TaxAuthority.CacheExists(TaxAuthorityID_CACHEITEM.CacheItemID) OrElse
        TaxAuthorityID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        TaxAuthorityID_CACHEITEM = Nothing
        Return False
      End If
      If ProjectTypeID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.ProjectType_SimpleList.CacheExists(ProjectTypeID_CACHEITEM.CacheItemID) OrElse
        ProjectTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        ProjectTypeID_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
