' Checks the cached lists behind the three project efficiency filter combo boxes, for client,
' project and team role. IsValid tests them in that order; a combo box that allows value selection
' needs its entry to be set, still present in its list's cache and not yet expired. The first
' failure returns False at once, clearing the entry if it was stale, so later combo boxes go
' unchecked on that call. A combo box with any other permission skips its check entirely.
Option Explicit On

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace TeamMemberPerformance.Details
    Friend Module TAB_PROJECTEFFICIENCY_FILTER_DATA
        Public Property ClientID_CACHEITEM As CacheItem
        Public Property ProjectID_CACHEITEM As CacheItem
        Public Property TeamRoleID_CACHEITEM As CacheItem

        Public Function IsValid(fields As Fields) As Boolean

            ' E.g. client and project both selectable with no project entry: the client check
            ' passes, the project check returns False, and team role is never examined.
            If CType(fields.ProjectEfficiency_ClientIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowValueSelection Then
                If ClientID_CACHEITEM Is Nothing Then
                    Return False
                End If

                ' The client entry is looked up in Client_ProjectEfficienyList's cache, so its
                ' CacheItemID has to name an item there.
                If Not RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheExists(ClientID_CACHEITEM.CacheItemID) Or ClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ClientID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            If CType(fields.ProjectEfficiency_ProjectIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowValueSelection Then
                If ProjectID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If Not RENNONOR.DataLayer.Project_SimpleList.CacheExists(ProjectID_CACHEITEM.CacheItemID) Or ProjectID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ProjectID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            ' Team role entries are looked up in the same TeamRole cache the project quality
            ' report filter uses, though each module keeps its own entry.
            If CType(fields.ProjectEfficiency_TeamRoleIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowValueSelection Then
                If TeamRoleID_CACHEITEM Is Nothing Then
                    Return False
                End If

                If Not RENNONOR.DataLayer.TeamRole.CacheExists(TeamRoleID_CACHEITEM.CacheItemID) Or TeamRoleID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    TeamRoleID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            Return True
        End Function
    End Module
End Namespace
