' Validates the cached team role entry behind the role tab's filter combo box. Only when that
' box's permission type is Show does IsValid check it. It fails if the entry is missing, and fails
' and clears the entry if it is gone from the TeamRole cache or expired at or before now. With any
' other permission it returns True.
Imports TELRAREL.Common

Namespace ProjectQuality_TeamMemberPerformance.Details
Friend Module TAB_PROJECTQUALITY_BYTEAMMEMBERROLE_FILTER_DATA

    Public Property TeamRoleID_CACHEITEM As DAL.Framework.CacheItem

    Public Function IsValid(fields As Fields) As Boolean

        If fields.ProjectQuality_ByTeamMemberRole_TeamRoleIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Show Then
            If TeamRoleID_CACHEITEM Is Nothing Then
                Return False

            ElseIf Not Helpers.RENNONOR.DataLayer. _
                       TeamRole.CacheExists(TeamRoleID_CACHEITEM.CacheItemID) _
                   OrElse TeamRoleID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then

                TeamRoleID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module
End Namespace
