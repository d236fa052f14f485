' Tracks the cached list behind the team member filter combo box and reports whether it can still
' be used. IsValid needs a set, present and unexpired cache entry only when that combo box allows
' value selection; any other permission returns True without looking at the entry.
Option Explicit On

Imports TELRAREL.Common
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace TeamMemberPerformance.Details
    Friend Module FILTER_PANEL_DATA
        Public Property TeamMemberUID_CACHEITEM As CacheItem

        Public Function IsValid(fields As Fields) As Boolean

            If CType(fields.TeamMemberUIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.AllowValueSelection Then
                If TeamMemberUID_CACHEITEM Is Nothing Then
                    Return False
                End If

                ' Or evaluates both sides, so ExpiryDateTime is read even when the cache is gone;
                ' an entry expiring exactly at Date.Now counts as expired and is cleared.
                If Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(TeamMemberUID_CACHEITEM.CacheItemID) Or TeamMemberUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    TeamMemberUID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            Return True
        End Function
    End Module
End Namespace
