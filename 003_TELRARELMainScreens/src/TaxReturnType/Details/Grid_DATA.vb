' Keeps one cache item for the tax return type grid and checks that it is still usable, dropping
' it once CacheExists no longer finds it or its expiry time has passed.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Namespace TaxReturnType.Details
Friend Module Grid_DATA
    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If
        If Not Common.Helpers.RENNONOR.DataLayer.TaxReturnType.CacheExists(CacheItem.CacheItemID) Or _
            CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
