' Holds one module-wide grid cache entry. IsValid fails when it is unset, gone from its cache or
' expired, and clears it in the last two cases.
Namespace DBFragmentField.Details
Friend Module DBFragmentFieldGrid_DATA

    Public Property CacheItem As Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        If Not Common.Helpers.RENNONOR.DataLayer.DBFragmentField.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
