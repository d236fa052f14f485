Imports TELRAREL.Common.DAL.Framework

Namespace EventLog.List

  Module FILTER_PANEL_DATA

    Public Property FilterEventStatusID_CACHEITEM As CacheItem
    Public Property SchedulerID_CACHEITEM As CacheItem
    Public Property ScheduleID_CACHEITEM As CacheItem
    Public Property JobID_CACHEITEM As CacheItem

    ''' <summary>
    ''' False when a list the filters were filled from is gone from the data layer or expired; the
    ''' item is cleared so the next refresh fills the filters again.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
      If FilterEventStatusID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.EventStatus.CacheExists(FilterEventStatusID_CACHEITEM.CacheItemID) OrElse
        FilterEventStatusID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        FilterEventStatusID_CACHEITEM = Nothing
        Return False
      End If
      If SchedulerID_CACHEITEM IsNot Nothing AndAlso (
        Not RENNONOR.DataLayer.DBScheduler.CacheExists(SchedulerID_CACHEITEM.CacheItemID) OrElse
        SchedulerID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
        SchedulerID_CACHEITEM = Nothing
        Return False
      End If
      Return True
    End Function

  End Module

End Namespace
