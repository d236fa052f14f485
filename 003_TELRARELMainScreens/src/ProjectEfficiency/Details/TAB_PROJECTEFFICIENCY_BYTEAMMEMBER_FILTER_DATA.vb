' Holds the cache items behind the by-team-member tab's job title group and parent user group
' filter combo boxes. IsValid checks only the Enabled combo boxes, in that order, requiring each
' item to be set, still cached and unexpired. A stale item is set to Nothing before False is
' returned, so later calls fail fast until it is replaced.
Imports TELRAREL.Common.Helpers

Namespace ProjectEfficiency.Details
Friend Module TAB_PROJECTEFFICIENCY_BYTEAMMEMBER_FILTER_DATA
  Public Property JobTitleGroupID_CACHEITEM As Common.DAL.Framework.CacheItem
  Public Property ParentUserGroupID_CACHEITEM As Common.DAL.Framework.CacheItem

  Public Function IsValid(ByVal fields As Fields) As Boolean
    If fields.ProjectEfficiency_ByTeamMember_JobTitleGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
      If (JobTitleGroupID_CACHEITEM Is Nothing) Then
        Return False
      End If
      If Not RENNONOR.DataLayer.JobTitleGroup.CacheExists(JobTitleGroupID_CACHEITEM.CacheItemID) Or JobTitleGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        JobTitleGroupID_CACHEITEM = Nothing
        Return False
      End If
    End If

    If fields.ProjectEfficiency_ByTeamMember_ParentUserGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
      If (ParentUserGroupID_CACHEITEM Is Nothing) Then
        Return False
      End If
      ' Uses the same JobTitleGroup and ParentUserGroup caches as the by-client filter, but checks
      ' this module's own cache items, so the two tabs can differ in validity.
      If Not RENNONOR.DataLayer.ParentUserGroup.CacheExists(ParentUserGroupID_CACHEITEM.CacheItemID) Or ParentUserGroupID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        ParentUserGroupID_CACHEITEM = Nothing
        Return False
      End If
    End If

    Return True
  End Function
End Module
End Namespace
