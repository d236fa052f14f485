' Checks whether the filter panel's cached lookup data can still be used. Each filter combo box
' with Read_Write permission needs its shared cache item to be set, still present in the
' data-layer cache, and not expired. IsValid returns False at the first failure. Combos without
' Read_Write permission skip their check entirely.
Namespace ExchangeRateDate.List

    Friend Module FILTER_PANEL_DATA

        Public Property CurrencyID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
        Public Property ExchangeRateSourceID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

        Public Function IsValid(ByVal fields As Fields) As Boolean
            If fields.CurrencyIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read_Write Then
                If CurrencyID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not Common.Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyID_CACHEITEM.CacheItemID) Or
                CurrencyID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ' Clearing the stale item makes any later IsValid call fail at the Nothing
                    ' check until a new cache item is assigned.
                    CurrencyID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If fields.ExchangeRateSourceIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read_Write Then
                If ExchangeRateSourceID_CACHEITEM Is Nothing Then
                    Return False
                ElseIf Not Common.Helpers.RENNONOR.DataLayer.ExchangeRateSource.CacheExists(ExchangeRateSourceID_CACHEITEM.CacheItemID) Or
                   ExchangeRateSourceID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ExchangeRateSourceID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function

    End Module

End Namespace
