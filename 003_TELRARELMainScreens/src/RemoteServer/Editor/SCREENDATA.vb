Imports TELRAREL.Common.DAL.Framework

Namespace RemoteServer.Editor
Module SCREENDATA

    Property CacheItem As CacheItem
    Property ServerTypeIDComboBox_CACHEITEM As CacheItem

    Function IsValid() As Boolean

        ' The record cache is needed only for a saved server; an expiry equal to now already
        ' counts as expired.
        If CacheItem IsNot Nothing AndAlso (Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.RemoteServer.CacheExists(CacheItem.CacheItemID) OrElse Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0) Then
            CacheItem = Nothing
            Return False
        End If

        If ServerTypeIDComboBox_CACHEITEM Is Nothing OrElse Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.RemoteServerType.CacheExists(ServerTypeIDComboBox_CACHEITEM.CacheItemID) OrElse Date.Compare(ServerTypeIDComboBox_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
            ServerTypeIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
