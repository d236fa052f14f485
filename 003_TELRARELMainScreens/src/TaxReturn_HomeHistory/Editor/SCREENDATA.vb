' Holds the screen's cache entry. IsValid accepts it only while the TaxReturn_HomeHistory data
' layer still has it and it hasn't expired; otherwise it clears it.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR
Namespace TaxReturn_HomeHistory.Editor
Module SCREENDATA

    Public Property CacheItem As CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If DataLayer.TaxReturn_HomeHistory.CacheExists(CacheItem.CacheItemID) = True AndAlso Date.Compare(CacheItem.ExpiryDateTime, Date.Now) > 0 Then Return True
        CacheItem = Nothing
        Return False
    End Function

End Module
End Namespace
