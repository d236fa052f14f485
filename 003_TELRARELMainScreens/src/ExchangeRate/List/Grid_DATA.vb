' Holds the grid's own exchange-rate cache item plus four lookup cache items, and IsValid reports
' whether all of them can still be used. The grid item is required: a missing, uncached or expired
' one fails. Each lookup item is optional and fails only when it is present but gone from its
' data-layer cache or expired. A failing item is set to Nothing before False is returned, and the
' first failure ends the call, so items later in the order stay as they were.
Option Explicit On
Imports RalnoRo.WinForms.Forms.Interfaces
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace ExchangeRate.List
Module Grid_DATA

    Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem
    Public Property CurrencyID_CACHEITEM As CacheItem
    Public Property CalendarYear_CACHEITEM As CacheItem
    Public Property ExchangeRateSourceID_CACHEITEM As CacheItem
    Public Property TreasuryExchangeRateSourceID_CACHEITEM As CacheItem

    Public Function IsValid() As Boolean

        ' An item whose ExpiryDateTime equals DateTime.Now counts as expired, because the test is
        ' <= and not <.
        If CacheItem Is Nothing OrElse (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRate.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now) Then

            CacheItem = Nothing
            Return False

        End If
        If CurrencyID_CACHEITEM IsNot Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyID_CACHEITEM.CacheItemID) Or CurrencyID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then

            CurrencyID_CACHEITEM = Nothing
            Return False

        End If
        If CalendarYear_CACHEITEM IsNot Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.CalendarYear.CacheExists(CalendarYear_CACHEITEM.CacheItemID) Or CalendarYear_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then

            CalendarYear_CACHEITEM = Nothing
            Return False

        End If
        If ExchangeRateSourceID_CACHEITEM IsNot Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateSource.CacheExists(ExchangeRateSourceID_CACHEITEM.CacheItemID) Or ExchangeRateSourceID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then

            ExchangeRateSourceID_CACHEITEM = Nothing
            Return False

        End If
        ' Both source items are checked against the same ExchangeRateSource cache.
        If TreasuryExchangeRateSourceID_CACHEITEM IsNot Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateSource.CacheExists(TreasuryExchangeRateSourceID_CACHEITEM.CacheItemID) Or TreasuryExchangeRateSourceID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then

            TreasuryExchangeRateSourceID_CACHEITEM = Nothing
            Return False

        End If

        Return True

    End Function

End Module
End Namespace
