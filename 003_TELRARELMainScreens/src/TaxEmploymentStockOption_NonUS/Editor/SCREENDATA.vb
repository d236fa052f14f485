' Keeps cache handles for the stock option editor's main data and for its three combo box lists,
' and checks whether they can still be used. IsValid needs the main item to be present. It checks
' each list item only when that item is set. When a handle's cache entry is gone or its expiry
' time has passed, IsValid clears that handle and returns False at once, so the remaining handles
' are not checked in that call.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Enumerations
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace TaxEmploymentStockOption_NonUS.Editor
Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property CompensationTypeIDComboBox_CACHEITEM As CacheItem
    Public Property CurrencyIDComboBox_CACHEITEM As CacheItem
    Public Property TaxEmployerIDComboBox_CACHEITEM As CacheItem

    Public Function IsValid() As Boolean

        ' A missing main item makes the data invalid, while missing list items further down are
        ' allowed.
        If CacheItem Is Nothing Then Return False
        If Not RENNONOR.DataLayer.TaxEmploymentStockOption.CacheExists(CacheItem.CacheItemID) _
        Or CacheItem.ExpiryDateTime <= DateTime.Now Then
            ' Clearing the handle makes the next call return False at the Nothing check, without
            ' asking the cache again.
            CacheItem = Nothing
            Return False
        End If
        If CompensationTypeIDComboBox_CACHEITEM IsNot Nothing Then
            If Not RENNONOR.DataLayer.CompensationType.CacheExists(CompensationTypeIDComboBox_CACHEITEM.CacheItemID) _
            Or CompensationTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                CompensationTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If CurrencyIDComboBox_CACHEITEM IsNot Nothing Then
            If Not RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) _
            Or CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                CurrencyIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If TaxEmployerIDComboBox_CACHEITEM IsNot Nothing Then
            If Not RENNONOR.DataLayer.TaxEmployer_SimpleList.CacheExists(TaxEmployerIDComboBox_CACHEITEM.CacheItemID) _
            Or TaxEmployerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                TaxEmployerIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        Return True

    End Function

End Module
End Namespace
