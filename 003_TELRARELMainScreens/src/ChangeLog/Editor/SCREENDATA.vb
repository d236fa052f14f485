' Holds one shared cache entry for the change-log editor, along with a check that drops the entry
' once it is stale.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Types.Framework
Imports TELRAREL.Common.Types.Objs
Namespace ChangeLog.Editor
    Module SCREENDATA

        Public Property CacheItem As CacheItem
        ''' <summary>
        ''' Returns False when nothing is cached. When the data layer no longer has the entry, or
        ''' its expiry is now or earlier, it also clears CacheItem, so later calls return False at
        ''' once.
        ''' </summary>
        Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ChangeLog.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module
End Namespace
