' Keeps the cache item for the income type grid and checks that it is still usable; a missing
' item, one that CacheExists no longer finds, or one at or past its expiry fails and is cleared.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Namespace TaxReturnType.Details
Friend Module TaxReturnTypeIncomeTypeGrid_DATA
    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If
        If Not Common.Helpers.RENNONOR.DataLayer.TaxReturnTypeIncomeType.CacheExists(CacheItem.CacheItemID) Or _
            CacheItem.ExpiryDateTime <= DateTime.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
