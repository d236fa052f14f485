' Holds a single shared cache entry and reports whether it is still usable.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework

Namespace ExchangeRateSource.List
Module Grid_DATA

  Public Property CacheItem As CacheItem

  Public Function IsValid() As Boolean

    If CacheItem Is Nothing Then Return False
    ' The entry is dropped if its cache record is gone or its expiry has been reached; an expiry
    ' equal to now also counts as expired.
    If (TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateSource.CacheExists(CacheItem.CacheItemID) = False) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
      CacheItem = Nothing
      Return False
    Else
      Return True
    End If

  End Function

End Module
End Namespace
