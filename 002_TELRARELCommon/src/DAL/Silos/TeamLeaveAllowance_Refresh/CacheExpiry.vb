' Clears the shared TeamLeaveAllowance cache so its next read goes to the database.
Namespace DAL.Silos.TeamLeaveAllowance_Refresh
Public Class CacheExpiry
    Public Shared Sub ExpireProcessRelatedCache()
        Helpers.RENNONOR.DataLayer.TeamLeaveAllowance.CacheItemList.Clear
    End Sub

End Class
End Namespace
