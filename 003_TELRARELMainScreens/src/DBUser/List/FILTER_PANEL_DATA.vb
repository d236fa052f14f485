Imports TELRAREL.Common.DAL.Framework

Namespace DBUser.List

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module FILTER_PANEL_DATA

    Public Property UserRoleID_CACHEITEM As CacheItem
    Public Property FilterTeamRoleID_CACHEITEM As CacheItem
    Public Property FilterTaxAuthorityID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      If UserRoleID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.DBUserRole.CacheExists(UserRoleID_CACHEITEM.CacheItemID) OrElse
        UserRoleID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        UserRoleID_CACHEITEM = Nothing
        Return False
      End If
      If FilterTeamRoleID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.TeamRole.CacheExists(FilterTeamRoleID_CACHEITEM.CacheItemID) OrElse
        FilterTeamRoleID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        FilterTeamRoleID_CACHEITEM = Nothing
        Return False
      End If
      If FilterTaxAuthorityID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.TaxAuthority.CacheExists(FilterTaxAuthorityID_CACHEITEM.CacheItemID) OrElse
        FilterTaxAuthorityID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        FilterTaxAuthorityID_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
