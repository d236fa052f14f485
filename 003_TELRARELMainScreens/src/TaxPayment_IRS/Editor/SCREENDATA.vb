' Holds handles to cached screen data for the tax payment editor and its two lookup lists, and
' reports whether they can still be used. IsValid requires the main handle but treats each lookup
' handle as optional. It checks each handle against the data layer's cache and its expiry time.
' Any handle found missing or expired is cleared to Nothing before returning False, so later
' checks fail at once.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace TaxPayment_IRS.Editor

    Module SCREENDATA

#Region " Screen Data "

        ''' <summary>
        ''' Module properties are shared, so one copy of each handle serves the whole process.
        ''' </summary>
        Public Property CacheItem As DAL.Framework.CacheItem
        Public Property PaymentBasisTypeIDComboBox_CACHEITEM As DAL.Framework.CacheItem
        Public Property TSJTypeIDComboBox_CACHEITEM As DAL.Framework.CacheItem

#End Region

#Region " Methods - IsValid Related "

        Public Function IsValid() As Boolean

            If (CacheItem Is Nothing) Then
                Return False
            End If

            ' Or evaluates both sides. A handle whose expiry equals the current time already
            ' counts as expired.
            If ((Not DataLayer.TaxPayment.CacheExists(CacheItem.CacheItemID)) Or (CacheItem.ExpiryDateTime <= Date.Now)) Then
                CacheItem = Nothing
                Return False
            End If

            ' A lookup handle that is Nothing skips its check and does not make IsValid fail.
            If (PaymentBasisTypeIDComboBox_CACHEITEM IsNot Nothing) Then
                If ((Not DataLayer.PaymentBasisType.CacheExists(PaymentBasisTypeIDComboBox_CACHEITEM.CacheItemID)) Or
                    (PaymentBasisTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now)) Then
                    PaymentBasisTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If (TSJTypeIDComboBox_CACHEITEM IsNot Nothing) Then
                If ((Not DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID)) Or
                    (TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now)) Then
                    TSJTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If

            ' Reaching this point means the main handle, and any lookup handle that is set, all
            ' exist and have not expired.
            Return True

        End Function

#End Region

    End Module

End Namespace
