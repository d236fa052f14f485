' Holds one module-wide grid cache entry. IsValid returns False if it is unset, no longer cached
' or past expiry, and drops a stale entry.
Namespace DBFragmentField.Details
Friend Module FragmentGrid_DATA

    Public Property CacheItem As Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        If Not Common.Helpers.RENNONOR.DataLayer.Fragment.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
