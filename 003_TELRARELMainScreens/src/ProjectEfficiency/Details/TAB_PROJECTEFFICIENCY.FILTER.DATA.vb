' Holds the cache item last used for each of the client, project and team-role filter lists, and
' reports whether those lists are still current. IsValid checks only the lists whose combo box is
' editable. It returns False on the first one that has no item, whose cache entry is missing, or
' whose expiry is at or before Now.
Imports TELRAREL.Common.Helpers

Namespace ProjectEfficiency.Details
Friend Module TAB_PROJECTEFFICIENCY_FILTER_DATA

  Public Property ClientID_CACHEITEM As Common.DAL.Framework.CacheItem

  Public Property ProjectID_CACHEITEM As Common.DAL.Framework.CacheItem

  Public Property TeamRoleID_CACHEITEM As Common.DAL.Framework.CacheItem

  ''' <summary>
  ''' Read-only or hidden combo boxes never make this return False.
  ''' </summary>
  Public Function IsValid(fields As Fields) As Boolean

    If fields.ProjectEfficiency_ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable Then

      If ClientID_CACHEITEM Is Nothing Then Return False
      ' A stale item is cleared here, so later calls fail at the Nothing check until the property
      ' is set again after a reload.
      If Not RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheExists(ClientID_CACHEITEM.CacheItemID) Or
     ClientID_CACHEITEM.ExpiryDateTime <= Now Then
        ClientID_CACHEITEM = Nothing
        Return False
      End If

    End If

    If fields.ProjectEfficiency_ProjectIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable Then

      If ProjectID_CACHEITEM Is Nothing Then Return False
      If Not RENNONOR.DataLayer.Project_SimpleList.CacheExists(ProjectID_CACHEITEM.CacheItemID) Or
     ProjectID_CACHEITEM.ExpiryDateTime <= Now Then
        ProjectID_CACHEITEM = Nothing
        Return False
      End If

    End If

    If fields.ProjectEfficiency_TeamRoleIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Editable Then

      If TeamRoleID_CACHEITEM Is Nothing Then Return False
      If Not RENNONOR.DataLayer.TeamRole.CacheExists(TeamRoleID_CACHEITEM.CacheItemID) Or
     TeamRoleID_CACHEITEM.ExpiryDateTime <= Now Then
        TeamRoleID_CACHEITEM = Nothing
        Return False
      End If

    End If

    Return True

  End Function

End Module
End Namespace
