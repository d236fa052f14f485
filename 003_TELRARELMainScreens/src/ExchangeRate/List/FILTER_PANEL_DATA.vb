' Holds the cache items behind the exchange-rate list's three filter combo boxes and decides
' whether they can still be used. IsValid checks the current permission type of each combo box.
' Only a box whose permission is Save needs its cache item, and that item must be present, still
' known to its data-layer cache and not past its expiry time. Checks run in a fixed order
' (currency, calendar year, then source) and stop at the first failure, so a stale item is cleared
' only when the checks reach it.
Option Explicit On
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Forms.Interfaces
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace ExchangeRate.List
Module FILTER_PANEL_DATA

    Public Property CurrencyID_CACHEITEM As CacheItem
    Public Property CalendarYear_CACHEITEM As CacheItem
    Public Property FilterExchangeRateSourceID_CACHEITEM As CacheItem

    Public Function IsValid(screenFields As Fields) As Boolean

        ' A box with any permission other than Save skips its check, so its cache item may be
        ' missing or stale while IsValid still returns True.
        If DirectCast(screenFields.CurrencyIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Save Then

            If CurrencyID_CACHEITEM Is Nothing Then

                Return False

            ElseIf Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyID_CACHEITEM.CacheItemID) Or CurrencyID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then

                ' Clearing the stale item makes the next call fail at the Is Nothing test until
                ' the item is assigned again.
                CurrencyID_CACHEITEM = Nothing
                Return False

            End If

        End If
        If DirectCast(screenFields.CalendarYearFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Save Then

            If CalendarYear_CACHEITEM Is Nothing Then

                Return False

            ElseIf Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.CalendarYear.CacheExists(CalendarYear_CACHEITEM.CacheItemID) Or CalendarYear_CACHEITEM.ExpiryDateTime <= DateTime.Now Then

                CalendarYear_CACHEITEM = Nothing
                Return False

            End If

        End If
        If DirectCast(screenFields.FilterExchangeRateSourceIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Save Then

            If FilterExchangeRateSourceID_CACHEITEM Is Nothing Then

                Return False

            ElseIf Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExchangeRateSource.CacheExists(FilterExchangeRateSourceID_CACHEITEM.CacheItemID) Or FilterExchangeRateSourceID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then

                FilterExchangeRateSourceID_CACHEITEM = Nothing
                Return False

            End If

        End If

        Return True

    End Function

End Module
End Namespace
