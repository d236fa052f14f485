' Holds the cache items for the by-team-role tab's three filter lookups and checks that they are
' still usable. IsValid checks the team role, role KPI status and in-house KPI status items in
' that order. It stops at the first item that is missing, absent from its data-layer cache, or
' expired.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace Project_PipelinePerformance.Details
Module TAB_PROJECT_PIPELINEPERFORMANCEBYTEAMROLE_FILTER_DATA

   Public Property TeamRoleID_CACHEITEM As CacheItem
   Public Property RoleKPIStatusID_CACHEITEM As CacheItem
   Public Property InHouseKPIStatusID_CACHEITEM As CacheItem

   Public Function IsValid(fields As Fields) As Boolean
      ' An item is checked only while its combo box has Edit permission. Under any other
      ' permission a missing item never fails validation.
      If fields.Project_PipelinePerformanceByTeamRole_TeamRoleIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit Then
         If TeamRoleID_CACHEITEM Is Nothing Then Return False
         If DataLayer.TeamRole.CacheExists(TeamRoleID_CACHEITEM.CacheItemID) = False Or TeamRoleID_CACHEITEM.ExpiryDateTime <= Date.Now Then
            TeamRoleID_CACHEITEM = Nothing
            Return False
         End If
      End If
      If fields.Project_PipelinePerformanceByTeamRole_RoleKPIStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit Then
         If RoleKPIStatusID_CACHEITEM Is Nothing Then Return False
         ' Both KPI status items use the same KPIStatus cache. An early return here skips the
         ' in-house check, so a stale in-house item stays set until a later call reaches it.
         If DataLayer.KPIStatus.CacheExists(RoleKPIStatusID_CACHEITEM.CacheItemID) = False Or RoleKPIStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
            RoleKPIStatusID_CACHEITEM = Nothing
            Return False
         End If
      End If
      If fields.Project_PipelinePerformanceByTeamRole_InHouseKPIStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit Then
         If InHouseKPIStatusID_CACHEITEM Is Nothing Then Return False
         If DataLayer.KPIStatus.CacheExists(InHouseKPIStatusID_CACHEITEM.CacheItemID) = False Or InHouseKPIStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
            InHouseKPIStatusID_CACHEITEM = Nothing
            Return False
         End If
      End If
      Return True
   End Function

End Module
End Namespace
