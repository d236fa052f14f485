' Keeps cache entries for the screen's record data and its three lookup lists as module-level
' state and checks whether they are still current. IsValid tests the record entry first, then each
' lookup entry, and stops at the first stale one.
Option Strict On
Option Explicit On
Option Infer On

Imports TELRAREL.Common
Imports TELRAREL.Common.BusinessObject
Imports TELRAREL.Common.DAL.Framework


Namespace TaxGift_FromCorp.Editor

    Module SCREENDATA

        ''' <summary>
        ''' Module properties are shared by every caller in the process, so clearing one here
        ''' affects all of them.
        ''' </summary>
        Public Property CacheItem() As CacheItem
        Public Property CurrencyIDComboBox_CACHEITEM() As CacheItem
        Public Property GiftCorpTypeIDComboBox_CACHEITEM() As CacheItem
        Public Property TSJTypeIDComboBox_CACHEITEM() As CacheItem

        ''' <summary>
        ''' A missing record entry makes the result False, but a lookup entry that is Nothing is
        ''' skipped. Because of the ElseIf chain, each call clears at most one entry.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            ElseIf Not Helpers.RENNONOR.DataLayer.TaxGift.CacheExists(CacheItem.CacheItemID) = True Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            ElseIf CurrencyIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) = True Or CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then ' force data load on next cache check
                CurrencyIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf GiftCorpTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Helpers.RENNONOR.DataLayer.GiftCorpType.CacheExists(GiftCorpTypeIDComboBox_CACHEITEM.CacheItemID) = True Or GiftCorpTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then ' force data load on next cache check
                GiftCorpTypeIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf TSJTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Helpers.RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) = True Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then ' force data load on next cache check
                TSJTypeIDComboBox_CACHEITEM = Nothing
                Return False
            Else
                Return True
            End If

        End Function

    End Module

End Namespace
