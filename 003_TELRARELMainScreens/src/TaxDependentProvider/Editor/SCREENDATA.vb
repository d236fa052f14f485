' Holds module-wide cache entries for the provider editor's data and its two combo box lists, and
' IsValid decides whether they can still be used.
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework

Namespace TaxDependentProvider.Editor
Module SCREENDATA

    Public Property CacheItem As CacheItem

    Public Property ProviderTypeIDComboBox_CACHEITEM As CacheItem
    Public Property TSJTypeIDComboBox_CACHEITEM As CacheItem


    ''' <summary>
    ''' The main entry must exist, but each combo entry passes when Nothing. Any entry missing from
    ''' its data layer cache, or expiring at or before now, is set to Nothing and False is returned.
    ''' For example, a stale ProviderType entry fails once; the next call with a valid main entry
    ''' returns True.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        ElseIf RENNONOR.DataLayer.TaxDependentProvider.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        If ProviderTypeIDComboBox_CACHEITEM Is Nothing = False AndAlso (RENNONOR.DataLayer.ProviderType.CacheExists(ProviderTypeIDComboBox_CACHEITEM.CacheItemID) = False Or ProviderTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            ProviderTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If
        If TSJTypeIDComboBox_CACHEITEM Is Nothing = False AndAlso (RENNONOR.DataLayer.TSJType.CacheExists(TSJTypeIDComboBox_CACHEITEM.CacheItemID) = False Or TSJTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            TSJTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
