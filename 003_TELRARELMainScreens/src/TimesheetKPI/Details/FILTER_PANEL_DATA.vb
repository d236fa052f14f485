' Decides whether the filter panel can reuse its cached lookup lists instead of reloading them.
' Four module-level properties hold one cache item per filter combo box and are shared by every
' caller of this module. FILTER_PANEL_DATA.IsValid checks only the combo boxes whose permission is
' Load, in a fixed order, and stops at the first stale one. When it finds one, it clears that
' property, so a fresh item must be stored before the check can pass again.
' TAB_TIMESHEETKPI_FILTER_DATA.IsValid always reports valid.
Namespace TimesheetKPI.Details

    Module FILTER_PANEL_DATA

#Region " Properties "

        ''' <summary>
        ''' IsValid reads each item and sets it to Nothing when stale, so it must be assigned again
        ''' after the matching list is cached.
        ''' </summary>
        Public Property LocationID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
        Public Property TeamMemberUID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
        Public Property JobTitleGroupID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
        Public Property ParentUserGroupID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
#End Region

#Region " Methods "

        Public Function IsValid(fields As Fields) As Boolean

            ' A combo box without Load permission is skipped, so its cache item may be Nothing
            ' without failing the check.
            If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Load Then

                If LocationID_CACHEITEM Is Nothing Then Return False

                ' Or evaluates both sides. The item is stale if the data layer no longer holds its
                ' ID or its expiry is at or before now; for example, expiry 10:00 with now 10:00
                ' gives Compare 0, and the item fails.
                If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or Date.Compare(LocationID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then

                    LocationID_CACHEITEM = Nothing

                    Return False

                End If

            End If

            If fields.TeamMemberUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Load Then

                If TeamMemberUID_CACHEITEM Is Nothing Then Return False

                If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(TeamMemberUID_CACHEITEM.CacheItemID) Or Date.Compare(TeamMemberUID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then

                    TeamMemberUID_CACHEITEM = Nothing

                    Return False

                End If

            End If

            If fields.JobTitleGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Load Then

                If JobTitleGroupID_CACHEITEM Is Nothing Then Return False

                If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.JobTitleGroup.CacheExists(JobTitleGroupID_CACHEITEM.CacheItemID) Or Date.Compare(JobTitleGroupID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then

                    JobTitleGroupID_CACHEITEM = Nothing

                    Return False

                End If

            End If

            If fields.ParentUserGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Load Then

                If ParentUserGroupID_CACHEITEM Is Nothing Then Return False

                If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ParentUserGroup.CacheExists(ParentUserGroupID_CACHEITEM.CacheItemID) Or Date.Compare(ParentUserGroupID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then

                    ParentUserGroupID_CACHEITEM = Nothing

                    Return False

                End If

            End If

            ' This is reached only when every Load-permitted combo box has a live cache item.
            Return True

        End Function

#End Region

    End Module

    Module TAB_TIMESHEETKPI_FILTER_DATA
#Region " Methods "

        ''' <summary>
        ''' There are no checks here, so the tab's filter data never forces a reload.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            Return True

        End Function

#End Region
    End Module
End Namespace
