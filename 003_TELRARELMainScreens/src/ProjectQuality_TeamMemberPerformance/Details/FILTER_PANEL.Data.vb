' Holds the cache entries behind the four filter combo boxes of the filter panel and decides
' whether they can still be reused. IsValid checks the boxes in a fixed order: TeamMemberUID,
' JobTitleGroupID, ParentUserGroupID, then LocationID. It checks a box only when its current
' permission type is Show, and it ignores boxes with any other permission. The module-level
' properties are shared state, so whatever sets them and whatever calls IsValid see the same
' entries.
Imports TELRAREL.Common

Namespace ProjectQuality_TeamMemberPerformance.Details
Friend Module FILTER_PANEL_DATA

    Public Property TeamMemberUID_CACHEITEM As DAL.Framework.CacheItem
    Public Property JobTitleGroupID_CACHEITEM As DAL.Framework.CacheItem
    Public Property ParentUserGroupID_CACHEITEM As DAL.Framework.CacheItem
    Public Property LocationID_CACHEITEM As DAL.Framework.CacheItem

    ''' <summary>
    ''' Returns False at the first visible box whose entry is missing, gone from its data-layer
    ''' cache, or expired at or before now. Entries after that box are neither examined nor cleared
    ''' on that call. True means every visible box passed.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean

        If fields.TeamMemberUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Show Then
            If TeamMemberUID_CACHEITEM Is Nothing Then
                Return False

            ElseIf Not Helpers.RENNONOR.DataLayer. _
                       DBUser_SimpleList.CacheExists(TeamMemberUID_CACHEITEM.CacheItemID) _
                   OrElse TeamMemberUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then

                ' Dropping the stale entry makes the next call fail at the Nothing check without
                ' querying the data layer again.
                TeamMemberUID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.JobTitleGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Show Then
            If JobTitleGroupID_CACHEITEM Is Nothing Then
                Return False

            ElseIf Not Helpers.RENNONOR.DataLayer. _
                       JobTitleGroup.CacheExists(JobTitleGroupID_CACHEITEM.CacheItemID) _
                   OrElse JobTitleGroupID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then

                JobTitleGroupID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ParentUserGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Show Then
            If ParentUserGroupID_CACHEITEM Is Nothing Then
                Return False

            ElseIf Not Helpers.RENNONOR.DataLayer. _
                       ParentUserGroup.CacheExists(ParentUserGroupID_CACHEITEM.CacheItemID) _
                   OrElse ParentUserGroupID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then

                ParentUserGroupID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Show Then
            If LocationID_CACHEITEM Is Nothing Then
                Return False

            ElseIf Not Helpers.RENNONOR.DataLayer. _
                       Location.CacheExists(LocationID_CACHEITEM.CacheItemID) _
                   OrElse LocationID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then

                LocationID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module
End Namespace
