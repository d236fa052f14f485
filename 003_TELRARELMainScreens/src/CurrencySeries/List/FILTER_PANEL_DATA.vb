' Holds the cache items behind the currency-series list filter combo boxes and tells whether they
' can still be reused. IsValid stops at the first failed check. A cache item that is gone from its
' data layer cache or has expired is cleared, so the caller gets False now and finds Nothing
' afterwards.
Namespace CurrencySeries.List
Friend Module FILTER_PANEL_DATA

    Public Property CurrencyID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property ExchangeRateSourceID_CACHEITEM As Common.DAL.Framework.CacheItem

    Public Function IsValid(fields As Fields) As Boolean

        ' A combo whose permission is anything other than Viewable needs no cache item here.
        If fields.CurrencyIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Viewable Then

            If CurrencyID_CACHEITEM Is Nothing Then
                Return False
            Else
                ' Or evaluates both sides, and an expiry equal to Date.Now already counts as
                ' stale.
                If (Not Common.Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyID_CACHEITEM.CacheItemID)) Or (CurrencyID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    CurrencyID_CACHEITEM = Nothing
                    Return False
                End If
            End If

        End If

        If fields.ExchangeRateSourceIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Viewable Then

            If ExchangeRateSourceID_CACHEITEM Is Nothing Then
                Return False
            Else
                If (Not Common.Helpers.RENNONOR.DataLayer.ExchangeRateSource.CacheExists(ExchangeRateSourceID_CACHEITEM.CacheItemID)) Or (ExchangeRateSourceID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                    ExchangeRateSourceID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If

        Return True

    End Function

End Module
End Namespace
