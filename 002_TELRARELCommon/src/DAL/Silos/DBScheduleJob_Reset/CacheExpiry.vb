Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.DBScheduleJob_Reset
''' <summary>
''' Clears the cached lists that a change through DBScheduleJob_Reset makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.DBScheduleJob_Reset.CacheItemList.Clear()
        RENNONOR.DataLayer.DBScheduleJob.CacheItemList.Clear()
        RENNONOR.DataLayer.DBScheduleJob_ClearBlockedUntilDateTime.CacheItemList.Clear()
        RENNONOR.DataLayer.DBScheduleJob_IsBlackOutTime.CacheItemList.Clear()
        RENNONOR.DataLayer.DBScheduleJob_TaskList.CacheItemList.Clear()
    End Sub
End Class
End Namespace
