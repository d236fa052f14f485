' Holds the cached lookup data behind the two filter combo boxes and decides whether it can still
' be used. IsValid checks only combo boxes whose current permission is Write; for each, the
' matching module-level cache item must be set, still present in its data-layer cache and not
' expired. A failing item is reset to Nothing, and that state persists across calls until a caller
' assigns a new item.
Namespace ProjectType.List
Module FILTER_PANEL_DATA

    Public Property TaxAuthorityID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem = Nothing
    Public Property FilterExtensionTypeID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem = Nothing

    Public Function IsValid(fields As Fields) As Boolean
        If (fields.TaxAuthorityIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write) Then
            If TaxAuthorityID_CACHEITEM Is Nothing Then
                Return False
            End If

            ' An expiry equal to now already fails, since Date.Compare then returns 0 and the test
            ' is <= 0; the same rule applies to the second item below.
            If (Not (TELRAREL.Common.Helpers.RENNONOR.DataLayer.TaxAuthority.CacheExists(TaxAuthorityID_CACHEITEM.CacheItemID))) OrElse Date.Compare(TaxAuthorityID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                TaxAuthorityID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If (fields.FilterExtensionTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write) Then
            If FilterExtensionTypeID_CACHEITEM Is Nothing Then
                Return False
            End If

            If (Not (TELRAREL.Common.Helpers.RENNONOR.DataLayer.ExtensionType.CacheExists(FilterExtensionTypeID_CACHEITEM.CacheItemID))) OrElse Date.Compare(FilterExtensionTypeID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                FilterExtensionTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module
End Namespace
