' Holds three module-level cache items that every user of this module shares: one for the alimony
' record and one for each of the two combo lists. IsValid confirms that each item is still present
' in its data-layer cache and has not expired. It clears the item that fails.
Imports TELRAREL.Common.Helpers

Namespace TaxAlimony_Received.Editor
    Module SCREENDATA
        Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem
        Public Property CurrencyIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
        Public Property TSJTypeIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

        ''' <summary>
        ''' The record item is required, but either combo item may be Nothing and still pass. Checks
        ''' stop at the first failure, so only that one item is cleared on that call. An expiry
        ''' equal to Date.Now counts as expired.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not RENNONOR.DataLayer.TaxAlimony.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            If CurrencyIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) Or CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                CurrencyIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            If TSJTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                TSJTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            Return True
        End Function
    End Module
End Namespace
