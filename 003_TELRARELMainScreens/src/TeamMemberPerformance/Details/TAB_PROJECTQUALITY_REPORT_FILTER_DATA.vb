' Checks the cached team role list behind the project quality report filter. When the team role
' combo box allows value selection, IsValid returns False if the entry is unset, missing from the
' TeamRole cache or expired, clearing it in the last two cases; otherwise it returns True.
Option Explicit On

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace TeamMemberPerformance.Details
    Friend Module TAB_PROJECTQUALITY_REPORT_FILTER_DATA
        Public Property TeamRoleID_CACHEITEM As CacheItem

        Public Function IsValid(fields As Fields) As Boolean

            If CType(fields.ProjectQuality_Report_TeamRoleIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowValueSelection Then
                If TeamRoleID_CACHEITEM Is Nothing Then
                    Return False
                End If

                ' An expiry equal to Date.Now counts as expired, and Or reads ExpiryDateTime even
                ' when the cache check already failed.
                If Not RENNONOR.DataLayer.TeamRole.CacheExists(TeamRoleID_CACHEITEM.CacheItemID) Or TeamRoleID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    TeamRoleID_CACHEITEM = Nothing
                    Return False
                End If

            End If
            Return True
        End Function
    End Module
End Namespace
