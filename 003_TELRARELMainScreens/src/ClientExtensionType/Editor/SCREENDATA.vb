' Holds the screen's cached data and the caches behind its two combo boxes; IsValid checks that
' each held entry still exists in its data layer cache and has not expired, clearing the first
' stale one it finds.
Namespace ClientExtensionType.Editor
Module SCREENDATA

    Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem
    Public Property ExtensionStatusIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
    Public Property ExtensionTypeIDComboBox_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        ' Or evaluates both sides, so ExpiryDateTime is read even when CacheExists is False; an
        ' entry expiring exactly now counts as stale.
        If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientExtensionType.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' A combo box cache that was never loaded passes; only a held but stale one fails.
        If ExtensionStatusIDComboBox_CACHEITEM IsNot Nothing Then
            If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExtensionStatus.CacheExists(ExtensionStatusIDComboBox_CACHEITEM.CacheItemID) Or ExtensionStatusIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ExtensionStatusIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        If ExtensionTypeIDComboBox_CACHEITEM IsNot Nothing Then
            If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExtensionType.CacheExists(ExtensionTypeIDComboBox_CACHEITEM.CacheItemID) Or ExtensionTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ExtensionTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True

    End Function
End Module
End Namespace
