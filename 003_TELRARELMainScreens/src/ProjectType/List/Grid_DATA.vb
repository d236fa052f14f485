' Reports whether the cached grid item is still usable: set, still in the ProjectType cache and
' expiring after now; a failing item is cleared to Nothing.
Namespace ProjectType.List
Module Grid_DATA

    Public Property CacheItem As TELRAREL.Common.DAL.Framework.CacheItem = Nothing

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        If (Not (TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectType.CacheExists(CacheItem.CacheItemID))) OrElse Date.Compare(CacheItem.ExpiryDateTime, DateTime.Now) <= 0 Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
