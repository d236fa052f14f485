' Holds the cache items behind the by-project tab's client and project filter combo boxes. For
' each combo box whose permission is Enabled, in that order, IsValid requires a set item that its
' data layer list still caches and whose expiry is still in the future. It clears a stale item and
' returns False at the first failure.
Imports TELRAREL.Common.Helpers

Namespace ProjectEfficiency.Details
Friend Module TAB_PROJECTEFFICIENCY_BYPROJECT_FILTER_DATA
  Public Property ClientID_CACHEITEM As Common.DAL.Framework.CacheItem
  Public Property ProjectID_CACHEITEM As Common.DAL.Framework.CacheItem

  Public Function IsValid(ByVal fields As Fields) As Boolean
    If fields.ProjectEfficiency_ByProject_ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
      If (ClientID_CACHEITEM Is Nothing) Then
        Return False
      End If
      If Not RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheExists(ClientID_CACHEITEM.CacheItemID) Or ClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ClientID_CACHEITEM = Nothing
        Return False
      End If
    End If
    If fields.ProjectEfficiency_ByProject_ProjectIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
      If (ProjectID_CACHEITEM Is Nothing) Then
        Return False
      End If
      ' The project check is reached only if the client filter passed or was not Enabled.
      If Not RENNONOR.DataLayer.Project_SimpleList.CacheExists(ProjectID_CACHEITEM.CacheItemID) Or ProjectID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ProjectID_CACHEITEM = Nothing
        Return False
      End If
    End If

    Return True
  End Function
End Module
End Namespace
