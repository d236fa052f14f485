' Holds the cache entry for the project quality by team member role grid and checks it before
' reuse. IsValid returns False when no entry is set, its cache no longer exists or its expiry time
' has arrived, clearing the entry in the last two cases.
Option Explicit On

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace TeamMemberPerformance.Details

    Friend Module ProjectQuality_ByTeamMemberRoleGrid_DATA
        Public Property CacheItem As CacheItem

        Public Function IsValid() As Boolean
            If (CacheItem Is Nothing) Then
                Return False
            End If

            If Not RENNONOR.DataLayer.ProjectQuality_ByTeamMemberRoleList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function


    End Module
End Namespace
