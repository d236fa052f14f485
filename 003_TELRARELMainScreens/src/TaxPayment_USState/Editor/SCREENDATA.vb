' Holds module-wide cache entries for the editor's main data and its four lookup lists, and
' IsValid decides whether they are still usable. Because module members are shared, every caller
' in the process sees the same entries.
Namespace TaxPayment_USState.Editor
Module SCREENDATA

    Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem

    Public Property PaymentBasisTypeIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
    Public Property TaxPaymentTypeIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
    Public Property TSJTypeIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
    Public Property USStateIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Returns False when the main entry is missing, is gone from the data layer, or has expired.
    ''' Lookup entries that are Nothing are skipped, but the first stale one is cleared and ends the
    ''' check at once.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        ' An expiry equal to the current time already counts as expired, and a stale main entry is
        ' set to Nothing so that later calls fail at the null test.
        If TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPayment.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' A stale lookup entry is cleared before the method returns False, so a second call skips
        ' it. If TaxPaymentTypeIDComboBox_CACHEITEM and USStateIDComboBox_CACHEITEM have both
        ' expired, the first call clears only the former.
        If PaymentBasisTypeIDComboBox_CACHEITEM IsNot Nothing Then
            If TELRAREL.Common.Helpers.RENNONOR.DataLayer.PaymentBasisType.CacheExists(PaymentBasisTypeIDComboBox_CACHEITEM.CacheItemID) = False OrElse PaymentBasisTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                PaymentBasisTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If TaxPaymentTypeIDComboBox_CACHEITEM IsNot Nothing Then
            If TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxPaymentType.CacheExists(TaxPaymentTypeIDComboBox_CACHEITEM.CacheItemID) = False OrElse TaxPaymentTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                TaxPaymentTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If TSJTypeIDComboBox_CACHEITEM IsNot Nothing Then
            If TELRAREL.Common.Helpers.RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) = False OrElse TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                TSJTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If
        If USStateIDComboBox_CACHEITEM IsNot Nothing Then
            If TELRAREL.Common.Helpers.RENNONOR.DataLayer.USState.CacheExists(USStateIDComboBox_CACHEITEM.CacheItemID) = False OrElse USStateIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                USStateIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module
End Namespace
