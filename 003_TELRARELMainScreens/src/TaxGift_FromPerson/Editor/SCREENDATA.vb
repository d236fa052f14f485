' Module-level state for the TaxGift_FromPerson editor: one main cache item plus three optional
' combo-box cache items, all shared by every caller of the module. IsValid checks each item
' against its data layer cache and its expiry time, and clears any item it finds stale.
Option Explicit On
Option Infer On
Option Strict On

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework

Namespace TaxGift_FromPerson.Editor
Module SCREENDATA

#Region "   PROPERTIES  "

    ''' <summary>
    ''' The screen data.
    ''' </summary>
    Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' The currency data.
    ''' </summary>
    Public Property CurrencyIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' The tax relationship data.
    ''' </summary>
    Public Property TaxRelationshipIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' The tsj type data.
    ''' </summary>
    Public Property TSJTypeIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

#End Region

#Region "   Methods "

    ''' <summary>
    ''' The main CacheItem is required, but a combo item that is Nothing counts as valid. Checks run
    ''' in a fixed order and stop at the first failure, so later items are not examined in that
    ''' call.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        ' Or, unlike OrElse, evaluates both sides. An item is stale if its cache entry is gone or
        ' its expiry is at or before Now: an expiry equal to Now gives Compare = 0, which counts
        ' as expired.
        If Not Helpers.RENNONOR.DataLayer.TaxGift.CacheExists(CacheItem.CacheItemID) _
        Or Date.Compare(CacheItem.ExpiryDateTime, Now) <= 0 Then

            ' Once cleared, later calls fail at the Nothing check until a new item is assigned.
            CacheItem = Nothing
            Return False

        End If

        If CurrencyIDComboBox_CACHEITEM IsNot Nothing _
        AndAlso (Not Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) _
        Or Date.Compare(CurrencyIDComboBox_CACHEITEM.ExpiryDateTime, Now) <= 0) Then

            ' A cleared combo item is treated as absent on the next call, so that call can pass
            ' its check.
            CurrencyIDComboBox_CACHEITEM = Nothing
            Return False

        End If

        If TaxRelationshipIDComboBox_CACHEITEM IsNot Nothing _
        AndAlso (Not Helpers.RENNONOR.DataLayer.TaxRelationship.CacheExists(TaxRelationshipIDComboBox_CACHEITEM.CacheItemID) _
        Or Date.Compare(TaxRelationshipIDComboBox_CACHEITEM.ExpiryDateTime, Now) <= 0) Then

            TaxRelationshipIDComboBox_CACHEITEM = Nothing
            Return False

        End If

        If TSJTypeIDComboBox_CACHEITEM IsNot Nothing _
        AndAlso (Not Helpers.RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) _
        Or Date.Compare(TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime, Now) <= 0) Then

            TSJTypeIDComboBox_CACHEITEM = Nothing
            Return False

        End If

        Return True

    End Function

#End Region

End Module
End Namespace
