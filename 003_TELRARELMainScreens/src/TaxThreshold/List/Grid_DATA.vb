' Keeps the cached data item for the tax threshold grid and a related calendar-year cache item,
' and decides whether they can still be reused. IsValid clears and rejects whichever item has
' expired or no longer exists in the data layer.
Imports RalnoRo.Logging

Imports TELRAREL.Common.Interfaces
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.Structures
Imports TELRAREL.Common.DTO


Namespace TaxThreshold.List
Module Grid_DATA
    Public Property CacheItem As CacheItem

    Public Property CalendarYear_CACHEITEM() As CacheItem

    Public Function IsValid() As Boolean

        If CacheItem is Nothing Then Return False

        ' Check main cache item not expired
        If Not RENNONOR.DataLayer.TaxThreshold.CacheExists(CacheItem.CacheItemID) _
                Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' Check related cache items not expired
        If CalendarYear_CACHEITEM IsNot Nothing AndAlso _
                (Not RENNONOR.DataLayer.CalendarYear.CacheExists(CalendarYear_CACHEITEM.CacheItemID) _
                  Or CalendarYear_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            CalendarYear_CACHEITEM = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
