' Keeps shared, module-level cache entries for the non-US interest editor and its three combo
' boxes, and checks whether they are still usable. IsValid requires the main entry but treats each
' combo entry as optional. It clears and rejects any entry that is missing from its data-layer
' cache or has expired.
Namespace TaxInterest_NonUS.Editor
  Module SCREENDATA
  Public Property CacheItem As Common.DAL.Framework.CacheItem
  Public Property CountryIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
  Public Property CurrencyIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
  Public Property TSJTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

  Public Function IsValid() As Boolean

    If CacheItem Is Nothing Then
      Return False
    ElseIf Not Common.Helpers.RENNONOR.DataLayer.TaxInterest.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If

    ' A combo entry that is Nothing is accepted. The first stale entry found returns False, and
    ' the entries after it are not checked.
    If CountryIDComboBox_CACHEITEM IsNot Nothing Then
      If Not Common.Helpers.RENNONOR.DataLayer.Country.CacheExists(CountryIDComboBox_CACHEITEM.CacheItemID) Or CountryIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        CountryIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If

    If CurrencyIDComboBox_CACHEITEM IsNot Nothing Then
      If Not Common.Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) Or CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        CurrencyIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If

    If TSJTypeIDComboBox_CACHEITEM IsNot Nothing Then
      If Not Common.Helpers.RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
        TSJTypeIDComboBox_CACHEITEM = Nothing
        Return False
      End If
    End If

    Return True

  End Function
  End Module
End Namespace
