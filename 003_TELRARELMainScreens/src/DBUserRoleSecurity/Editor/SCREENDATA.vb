Imports TELRAREL.Common.DAL.Framework

Namespace DBUserRoleSecurity.Editor
''' <summary>
''' Module members are shared, so one record cache and one permission type cache serve every editor
''' instance in the process.
''' </summary>
Module SCREENDATA

    Property CacheItem As CacheItem
    Property PermissionTypeIDComboBox_CACHEITEM As CacheItem

    ''' <summary>
    ''' Stops at the first stale cache, clearing it and returning False, so a stale record cache
    ''' leaves the permission type cache unchecked on that call.
    ''' </summary>
    Function IsValid() As Boolean

        ' The record cache is needed only for a saved record; an expiry equal to now already
        ' counts as expired.
        If CacheItem IsNot Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUserRoleSecurity.CacheExists(CacheItem.CacheItemID) OrElse Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0) Then
            CacheItem = Nothing
            Return False
        End If

        ' Unlike the record cache, a missing permission type cache counts as invalid.
        If PermissionTypeIDComboBox_CACHEITEM Is Nothing OrElse Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.PermissionType.CacheExists(PermissionTypeIDComboBox_CACHEITEM.CacheItemID) OrElse Date.Compare(PermissionTypeIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
            PermissionTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
