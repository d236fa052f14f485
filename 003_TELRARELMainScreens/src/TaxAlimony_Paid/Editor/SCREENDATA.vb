' Holds module-wide (shared) cache handles for the editor's main record data and for the currency
' and paid-by combo box lists. IsValid reports whether those handles still point to live,
' unexpired cache entries.
Imports TELRAREL.Common

Namespace TaxAlimony_Paid.Editor
    Module SCREENDATA
        Public Property CacheItem As DAL.Framework.CacheItem

        Public Property CurrencyIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        Public Property TSJTypeIDComboBox_CACHEITEM As DAL.Framework.CacheItem

        ''' <summary>
        ''' Checks stop at the first stale item, which alone is set to Nothing; the main item must
        ''' exist, while either combo item may be Nothing.
        ''' </summary>
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            ElseIf Not Common.Helpers.RENNONOR.DataLayer.TAXALIMONY_Get.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                ' Clearing the handle makes the next call fail at the first test without querying
                ' the cache again.
                CacheItem = Nothing
                Return False
            ElseIf CurrencyIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.RENNONOR.DataLayer.Currency_Select.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) Or CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                CurrencyIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf TSJTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.RENNONOR.DataLayer.CLIENTTSJTYPES_Select.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                TSJTypeIDComboBox_CACHEITEM = Nothing
                Return False
            Else
                Return True
            End If
        End Function
    End Module
End Namespace
