' Holds the cache item for the currency-series grid rows plus two optional lookup cache items, and
' IsValid tells whether they can be reused. The grid item is required, while each lookup is
' checked only when set. An item missing from its data layer cache or at or past its expiry is
' reset to Nothing before False is returned.
Imports TELRAREL.Main.Screens.CurrencySeries.List

Namespace CurrencySeries.List
Friend Module Grid_DATA

    Public Property CacheItem As Common.DAL.Framework.CacheItem
    Public Property CurrencyID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property ExchangeRateSourceID_CACHEITEM As Common.DAL.Framework.CacheItem

    Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        If (Not Common.Helpers.RENNONOR.DataLayer.CurrencySeries.CacheExists(CacheItem.CacheItemID)) Or (CacheItem.ExpiryDateTime <= Date.Now) Then
            CacheItem = Nothing
            Return False
        End If

        ' A lookup left as Nothing passes, unlike in the filter panel check, where a viewable
        ' combo requires its item.
        If (Not CurrencyID_CACHEITEM Is Nothing) Then
            If (Not Common.Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyID_CACHEITEM.CacheItemID)) Or (CurrencyID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                CurrencyID_CACHEITEM = Nothing
                Return False
            End If
        End If


        If (Not ExchangeRateSourceID_CACHEITEM Is Nothing) Then
            If (Not Common.Helpers.RENNONOR.DataLayer.ExchangeRateSource.CacheExists(ExchangeRateSourceID_CACHEITEM.CacheItemID)) Or (ExchangeRateSourceID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ExchangeRateSourceID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True

    End Function

End Module
End Namespace
