' Keeps a single shared cache entry for the client extension type grid and reports whether it is
' still usable.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework

Namespace Project.Details
Friend Module ClientExtensionTypeGrid_DATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        ' Both tests always run because Or does not short-circuit; an expiry equal to the current
        ' time already counts as expired, and clearing the entry makes later calls return False at
        ' the null check.
        If Not RENNONOR.DataLayer.ClientExtensionType_ByProjectID.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
