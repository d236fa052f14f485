Namespace CCHTaxReturnExportLog.Editor
Module SCREENDATA
    Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' A missing or expired item (expiry at or before now) is cleared, so later calls return False
    ''' without a lookup.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.CCHTaxReturnExportLog.CacheExists(CacheItem.CacheItemID) Or
            CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function
End Module
End Namespace
