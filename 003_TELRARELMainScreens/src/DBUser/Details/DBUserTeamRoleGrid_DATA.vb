' Holds the cache entries for the team-role grid and for the tax authority, team role and project
' complexity lookups it uses, and decides whether they can be reused. IsValid checks the main
' entry first, then each lookup entry that has been set. An entry that no longer exists in its
' data-layer cache, or whose expiry time has passed, is cleared and the check fails at once. The
' properties live on a module, so every caller in the project shares one copy.
Imports TELRAREL.Common.BER.Screens.DBUser.Details
Imports TELRAREL.Common.BO
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DBUser.Details
    Friend Module DBUserTeamRoleGrid_DATA

#Region " CACHEITEMS "

        Public Property CacheItem As CacheItem

        Public Property TaxAuthorityID_CACHEITEM As CacheItem

        Public Property TeamRoleID_CACHEITEM As CacheItem

        Public Property MaxProjectComplexityID_CACHEITEM As CacheItem

#End Region

#Region " ISVALID "

        Public Function IsValid() As Boolean

            ' The main entry is required: without it the check fails at once.
            If CacheItem Is Nothing Then Return False

            ' The boundary counts as expired, so an ExpiryDateTime equal to DateTime.Now fails.
            If (Not DataLayer.DBUserTeamRole.CacheExists(CacheItem.CacheItemID)) Or (CacheItem.ExpiryDateTime <= DateTime.Now) Then
                CacheItem = Nothing
                Return False
            End If

            ' Lookup entries left as Nothing are skipped rather than failing the check, unlike the
            ' main entry.
            If TaxAuthorityID_CACHEITEM IsNot Nothing Then
                If (Not DataLayer.TaxAuthority.CacheExists(TaxAuthorityID_CACHEITEM.CacheItemID)) Or TaxAuthorityID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ' Only the failing entry is cleared, and the return stops the checks, so
                    ' lookup entries after this one stay set and unchecked.
                    TaxAuthorityID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If TeamRoleID_CACHEITEM IsNot Nothing Then
                If (Not DataLayer.TeamRole.CacheExists(TeamRoleID_CACHEITEM.CacheItemID)) Or TeamRoleID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    TeamRoleID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If MaxProjectComplexityID_CACHEITEM IsNot Nothing Then
                If (Not DataLayer.ProjectComplexity.CacheExists(MaxProjectComplexityID_CACHEITEM.CacheItemID)) Or MaxProjectComplexityID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    MaxProjectComplexityID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function

#End Region

    End Module
End Namespace
