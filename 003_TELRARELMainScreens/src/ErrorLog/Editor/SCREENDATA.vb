Namespace ErrorLog.Editor
Module SCREENDATA
    Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Rows of this screen kept by key; ShowScreen drops the one under Key before its first Refresh.
    ''' </summary>
    Public ReadOnly Property CacheItems As New Dictionary(Of String, TELRAREL.Common.DAL.Framework.CacheItem)
    Public Property Key As String = String.Empty
    ''' <summary>
    ''' A missing or expired item (expiry at or before now) is cleared, so later calls return False
    ''' without a lookup.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ErrorLog.CacheExists(CacheItem.CacheItemID) Or
            CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function
End Module
End Namespace
