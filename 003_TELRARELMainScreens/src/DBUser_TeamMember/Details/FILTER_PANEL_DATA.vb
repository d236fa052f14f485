Imports TELRAREL.Common.DAL.Framework

Namespace DBUser_TeamMember.Details

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module FILTER_PANEL_DATA

    Public Property TeamMemberUID_CACHEITEM As CacheItem
    Public Property NewLeaveApproverUID_CACHEITEM As CacheItem
    Public Property NewAlternativeLeaveApproverUID_CACHEITEM As CacheItem
    Public Property NewCoachUID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      If TeamMemberUID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(TeamMemberUID_CACHEITEM.CacheItemID) OrElse
        TeamMemberUID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        TeamMemberUID_CACHEITEM = Nothing
        Return False
      End If
      If NewLeaveApproverUID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(NewLeaveApproverUID_CACHEITEM.CacheItemID) OrElse
        NewLeaveApproverUID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        NewLeaveApproverUID_CACHEITEM = Nothing
        Return False
      End If
      If NewAlternativeLeaveApproverUID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(NewAlternativeLeaveApproverUID_CACHEITEM.CacheItemID) OrElse
        NewAlternativeLeaveApproverUID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        NewAlternativeLeaveApproverUID_CACHEITEM = Nothing
        Return False
      End If
      If NewCoachUID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(NewCoachUID_CACHEITEM.CacheItemID) OrElse
        NewCoachUID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        NewCoachUID_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
