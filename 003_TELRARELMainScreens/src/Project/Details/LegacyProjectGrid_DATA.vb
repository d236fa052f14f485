' Holds the shared cache entry for the legacy project list and checks it against the data layer's
' cache and the entry's own expiry time.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework


Namespace Project.Details
Friend Module LegacyProjectGrid_DATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        ' A failed check clears the entry, so the next call returns False without querying the
        ' data layer.
        If Not RENNONOR.DataLayer.LegacyProject_List.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
