Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.DBSchedule_Cancel
''' <summary>
''' Clears the cached lists that a change through DBSchedule_Cancel makes stale: its own and those of the
''' silos that share its name.
''' </summary>
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        RENNONOR.DataLayer.DBSchedule_Cancel.CacheItemList.Clear()
        RENNONOR.DataLayer.DBSchedule.CacheItemList.Clear()
        RENNONOR.DataLayer.DBSchedule_Immediate.CacheItemList.Clear()
    End Sub
End Class
End Namespace
