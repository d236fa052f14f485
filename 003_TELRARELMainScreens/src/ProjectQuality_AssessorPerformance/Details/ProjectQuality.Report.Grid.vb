' Applies the same check as the by-assessor grid but against the report list cache: the stored
' item is usable only while its entry exists and has not expired.
Namespace ProjectQuality_AssessorPerformance.Details
Module ProjectQuality_ReportGrid_DATA

    Public Property CacheItem() As Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        Dim s As String

        If CacheItem Is Nothing Then
            Return False
        End If

        If Common.Helpers.RENNONOR.DataLayer.ProjectQuality_ReportList.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            s = "Not Valid; Cache Doesn't exist OR Cacheitem expired"
            CacheItem.Log(s)
            ' Clearing the item makes every later call return False until a new item is assigned.
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If
    End Function

End Module
End Namespace
