Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Framework

Namespace Address.Editor
''' <summary>
''' Tracks the cache items behind the address editor screen and checks that they are still usable.
''' IsValid checks the address cache first, then the country and US state combo caches, and stops at
''' the first stale one. Each stale item is reset to Nothing.
''' </summary>
Module SCREENDATA
    Public Property CacheItem As CacheItem
    Public Property CountryIDComboBox_CACHEITEM As CacheItem
    Public Property USStateIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' The address cache must exist and be unexpired. The two combo caches are checked only when
    ''' set, so Nothing there counts as valid.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False

        ElseIf Not RENNONOR.DataLayer.Address.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' Once cleared, later calls return False at the Nothing check without asking the data
            ' layer.
            CacheItem = Nothing
            Return False

        ElseIf Not CountryIDComboBox_CACHEITEM Is Nothing AndAlso
            (Not RENNONOR.DataLayer.Country.CacheExists(CountryIDComboBox_CACHEITEM.CacheItemID) Or CountryIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            ' Once cleared, this combo cache is skipped, so a later call can return True.
            CountryIDComboBox_CACHEITEM = Nothing
            Return False

        ElseIf Not USStateIDComboBox_CACHEITEM Is Nothing AndAlso
            (Not RENNONOR.DataLayer.USState.CacheExists(USStateIDComboBox_CACHEITEM.CacheItemID) Or USStateIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            USStateIDComboBox_CACHEITEM = Nothing
            Return False

        End If

        Return True
    End Function

End Module
End Namespace
