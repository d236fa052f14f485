Imports TELRAREL.Common.DAL.Framework

Namespace WorkflowAction.List

  ''' <summary>
  ''' Cached data of the screen, kept between refreshes so that unchanged data is not fetched again.
  ''' IsValid tells the screen when an item is gone from the data layer cache or expired.
  ''' </summary>
  Module FILTER_PANEL_DATA

    Public Property WorkflowTypeID_CACHEITEM As CacheItem
    Public Property WorkflowStatusID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Clears the first missing or expired item and returns False, so the next refresh fetches it again.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      If WorkflowTypeID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.WorkflowType.CacheExists(WorkflowTypeID_CACHEITEM.CacheItemID) OrElse
        WorkflowTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        WorkflowTypeID_CACHEITEM = Nothing
        Return False
      End If
      If WorkflowStatusID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.WorkflowStatus.CacheExists(WorkflowStatusID_CACHEITEM.CacheItemID) OrElse
        WorkflowStatusID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        WorkflowStatusID_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
