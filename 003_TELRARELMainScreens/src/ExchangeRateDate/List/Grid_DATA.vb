' Validates the grid's cached data, which is held in shared module properties. The main CacheItem
' is required: if it is Nothing, missing from the ExchangeRateDate cache, or expired, IsValid
' returns False. The currency and source items are optional, so Nothing passes, but a present item
' that is gone or expired fails. Any stale item is cleared.
Namespace ExchangeRateDate.List

    Friend Module Grid_DATA


        Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem
        Public Property CurrencyID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
        Public Property ExchangeRateSourceID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            Else
                If Not Common.Helpers.RENNONOR.DataLayer.ExchangeRateDate.CacheExists(CacheItem.CacheItemID) Or _
                   CacheItem.ExpiryDateTime <= Date.Now Then
                    CacheItem = Nothing
                    Return False
                Else
                    ' AndAlso ensures CacheItemID and ExpiryDateTime are read only from a non-null
                    ' item, so an absent optional item skips validation.
                    If CurrencyID_CACHEITEM IsNot Nothing AndAlso
                       (Not Common.Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyID_CACHEITEM.CacheItemID) Or
                        CurrencyID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                        CurrencyID_CACHEITEM = Nothing
                        Return False
                    End If

                    If ExchangeRateSourceID_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.RENNONOR.DataLayer.ExchangeRateSource.CacheExists(ExchangeRateSourceID_CACHEITEM.CacheItemID) Or
                        ExchangeRateSourceID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                        ExchangeRateSourceID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
                ' Reached only when the main item is fresh and each optional item is either absent
                ' or fresh.
                Return True
            End If
        End Function

    End Module

End Namespace
