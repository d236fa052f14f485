Imports TELRAREL.Common.DAL.Framework

Namespace WorkflowAction.List

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module Grid_DATA

    Public Property CacheItem As CacheItem
    Public Property WorkflowStatusID_CACHEITEM As CacheItem
    Public Property AssignToWorkflowStatusID_CACHEITEM As CacheItem
    Public Property AssignToTeamRoleID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing OrElse
        Not RENNONOR.DataLayer.WorkflowAction.CacheExists(CacheItem.CacheItemID) OrElse
        CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      End If
      If WorkflowStatusID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.WorkflowStatus_SimpleList.CacheExists(WorkflowStatusID_CACHEITEM.CacheItemID) OrElse
        WorkflowStatusID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        WorkflowStatusID_CACHEITEM = Nothing
        Return False
      End If
      If AssignToWorkflowStatusID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.WorkflowStatus_SimpleList.CacheExists(AssignToWorkflowStatusID_CACHEITEM.CacheItemID) OrElse
        AssignToWorkflowStatusID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        AssignToWorkflowStatusID_CACHEITEM = Nothing
        Return False
      End If
      If AssignToTeamRoleID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.TeamRole.CacheExists(AssignToTeamRoleID_CACHEITEM.CacheItemID) OrElse
        AssignToTeamRoleID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        AssignToTeamRoleID_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
