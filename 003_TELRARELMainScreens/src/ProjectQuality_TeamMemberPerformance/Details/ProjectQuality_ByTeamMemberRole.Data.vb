' Tracks the cache entry for the by-team-member-role grid. IsValid is True only when the entry is
' set, still exists in its list cache, and has an ExpiryDateTime later than now; otherwise it
' clears a stale entry.
Imports TELRAREL.Common

Namespace ProjectQuality_TeamMemberPerformance.Details
Friend Module ProjectQuality_ByTeamMemberRoleGrid_DATA
    Public Property CacheItem As DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False

        ElseIf Not Helpers.RENNONOR.DataLayer. _
                   ProjectQuality_ByTeamMemberRoleList.CacheExists(CacheItem.CacheItemID) _
               OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then

            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

End Module
End Namespace
