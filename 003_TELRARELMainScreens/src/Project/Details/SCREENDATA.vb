' Keeps the project cache entry in a shared property and reports whether it is still present in
' the data layer and unexpired.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework

Namespace Project.Details
Friend Module SCREENDATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        ' With no entry, the method returns without touching the data layer.
        If CacheItem Is Nothing Then
            Return False
        End If

        If Not RENNONOR.DataLayer.Project.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
