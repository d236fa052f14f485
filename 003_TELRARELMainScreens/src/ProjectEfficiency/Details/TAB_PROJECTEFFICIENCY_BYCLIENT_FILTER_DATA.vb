' Holds the cache items behind the by-client tab's client, job title group and parent user group
' filter combo boxes. IsValid checks, in that order, only the combo boxes whose permission is
' Enabled. It stops at the first item that is missing, no longer cached in its data layer list, or
' at or past its expiry. A stale item is cleared to Nothing before False is returned.
Imports TELRAREL.Common.Helpers

Namespace ProjectEfficiency.Details
Friend Module TAB_PROJECTEFFICIENCY_BYCLIENT_FILTER_DATA
  Public Property ClientID_CACHEITEM As Common.DAL.Framework.CacheItem
  Public Property JobTitleGroupID_CACHEITEM As Common.DAL.Framework.CacheItem
  Public Property ParentUserGroupID_CACHEITEM As Common.DAL.Framework.CacheItem

  Public Function IsValid(ByVal fields As Fields) As Boolean
    If fields.ProjectEfficiency_ByClient_ClientIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
      If (ClientID_CACHEITEM Is Nothing) Then
        Return False
      End If
      ' The client cache is the same Client_ProjectEfficienyList that the by-project filter
      ' checks, but each module keeps its own ClientID_CACHEITEM, so one can be valid while the
      ' other is stale.
      If Not RENNONOR.DataLayer.Client_ProjectEfficienyList.CacheExists(ClientID_CACHEITEM.CacheItemID) Or ClientID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ClientID_CACHEITEM = Nothing
        Return False
      End If
    End If
    If fields.ProjectEfficiency_ByClient_JobTitleGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
      If (JobTitleGroupID_CACHEITEM Is Nothing) Then
        Return False
      End If
      If Not RENNONOR.DataLayer.JobTitleGroup.CacheExists(JobTitleGroupID_CACHEITEM.CacheItemID) Or JobTitleGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        JobTitleGroupID_CACHEITEM = Nothing
        Return False
      End If
    End If
    ' A disabled combo box is skipped entirely, so True can be returned even while its cache item
    ' is Nothing or expired.
    If fields.ProjectEfficiency_ByClient_ParentUserGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
      If (ParentUserGroupID_CACHEITEM Is Nothing) Then
        Return False
      End If
      If Not RENNONOR.DataLayer.ParentUserGroup.CacheExists(ParentUserGroupID_CACHEITEM.CacheItemID) Or ParentUserGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ParentUserGroupID_CACHEITEM = Nothing
        Return False
      End If
    End If

    Return True
  End Function
End Module
End Namespace
