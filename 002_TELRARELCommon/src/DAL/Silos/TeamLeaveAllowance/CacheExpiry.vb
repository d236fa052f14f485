' Empties the shared TeamLeaveAllowance cache list, so later Get calls query the database again.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TeamLeaveAllowance
Public Class CacheExpiry

    Public Shared Sub ExpireSaveRelatedCache()
        RENNONOR.DataLayer.TeamLeaveAllowance.CacheItemList.Clear
    End Sub

End Class
End Namespace
