' Keeps the by-team-role summary grid's cache item. IsValid fails when none is set, and drops the
' item once the data layer lacks its ID or its expiry is not later than now.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace Project_PipelinePerformance.Details
Module Project_PipelinePerformanceByTeamRoleSummaryGrid_DATA

   Public Property CacheItem As CacheItem

   Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False
      If DataLayer.Project_PipelinePerformanceByTeamRoleSummaryList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
         CacheItem = Nothing
         Return False
      End If
      Return True
   End Function

End Module
End Namespace
