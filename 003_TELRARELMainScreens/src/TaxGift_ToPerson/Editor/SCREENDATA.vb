' Holds module-wide cache handles for the tax gift editor's main data and its currency, tax
' relationship and TSJ type combo lists. IsValid checks the main handle, then each combo handle in
' turn, against its data layer cache and expiry time. At the first failure it clears that stale
' handle and returns False.
Imports TELRAREL.Common

Namespace TaxGift_ToPerson.Editor
Module SCREENDATA

#Region "Screen Data"

    Public Property CacheItem As Common.DAL.Framework.CacheItem
    Public Property CurrencyIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property TaxRelationshipIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property TSJTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

#End Region

#Region "Screen Functions"

    ''' <summary>
    ''' Checks that the cache is still available return false if it is not.
    ''' </summary>
    ''' <returns>
    ''' True = known cache item still available
    ''' False = known cache item no longer available
    ''' </returns>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        ' A handle counts as stale when its cache entry is gone or its expiry time is now or
        ' earlier. Clearing it makes later calls fail at the Nothing check until a new item is
        ' assigned.
        If Helpers.RENNONOR.DataLayer.TaxGift.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' Combo handles are optional, so Nothing passes. Checking stops at the first stale handle,
        ' so any later stale handles stay set until the next call.
        If (Not CurrencyIDComboBox_CACHEITEM Is Nothing) AndAlso (Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyIDComboBox_CACHEITEM.CacheItemID) = False OrElse CurrencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            CurrencyIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        If (Not TaxRelationshipIDComboBox_CACHEITEM Is Nothing) AndAlso (Helpers.RENNONOR.DataLayer.TaxRelationship.CacheExists(TaxRelationshipIDComboBox_CACHEITEM.CacheItemID) = False OrElse TaxRelationshipIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            TaxRelationshipIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        If (Not TSJTypeIDComboBox_CACHEITEM Is Nothing) AndAlso (Helpers.RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) = False OrElse TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            TSJTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        Return True

    End Function

#End Region

End Module
End Namespace
