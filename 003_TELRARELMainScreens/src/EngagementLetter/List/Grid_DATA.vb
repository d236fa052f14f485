' Holds the cache entry for the engagement letter list grid. IsValid reports whether the entry can
' be reused, and clears it when its cache is gone or its expiry has been reached.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace EngagementLetter.List

Module Grid_DATA


    Public Property CacheItem As CacheItem


    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        Else
            ' An expiry equal to the current time counts as expired, because Compare returns 0 in
            ' that case.
            If Not RENNONOR.DataLayer.EngagementLetter_List.CacheExists(CacheItem.CacheItemID) Or DateTime.Compare(CacheItem.ExpiryDateTime, DateTime.Now) <= 0 Then
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If
        End If

    End Function


End Module


End Namespace
