' Decides whether the filter panel's cached drop-down lists can still be used, keeping one cache
' item each for the team member, location, office service line and office filters. IsValid checks
' the four combo boxes in that order, and only those whose permission is Enabled. Each checked
' item must be set, still reported as cached by its data layer list, and not yet expired. IsValid
' stops at the first failure, and a stale item is cleared to Nothing before it returns False.
Imports TELRAREL.Common.Helpers

Namespace ProjectEfficiency.Details
Friend Module FILTER_PANEL_DATA
  Public Property TeamMemberUID_CACHEITEM As Common.DAL.Framework.CacheItem
  Public Property LocationID_CACHEITEM As Common.DAL.Framework.CacheItem
  Public Property OfficeID_ServiceLineID_CACHEITEM As Common.DAL.Framework.CacheItem
  Public Property OfficeID_CACHEITEM As Common.DAL.Framework.CacheItem

  Public Function IsValid(ByVal fields As Fields) As Boolean
    If fields.TeamMemberUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
      If (TeamMemberUID_CACHEITEM Is Nothing) Then
        Return False
      End If
      ' VB's Or evaluates both sides, so ExpiryDateTime is read even when CacheExists is False;
      ' this works only because the Nothing check above has already returned. Expiry is inclusive:
      ' an item expiring at 10:00 and checked at exactly 10:00 is stale.
      If Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(TeamMemberUID_CACHEITEM.CacheItemID) Or TeamMemberUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        TeamMemberUID_CACHEITEM = Nothing
        Return False
      End If
    End If
    If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
      If (LocationID_CACHEITEM Is Nothing) Then
        Return False
      End If
      If Not RENNONOR.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or LocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        LocationID_CACHEITEM = Nothing
        Return False
      End If
    End If
    If fields.OfficeID_ServiceLineIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
      If (OfficeID_ServiceLineID_CACHEITEM Is Nothing) Then
        Return False
      End If
      If Not RENNONOR.DataLayer.ServiceLine.CacheExists(OfficeID_ServiceLineID_CACHEITEM.CacheItemID) Or OfficeID_ServiceLineID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        OfficeID_ServiceLineID_CACHEITEM = Nothing
        Return False
      End If
    End If
    If fields.OfficeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
      If (OfficeID_CACHEITEM Is Nothing) Then
        Return False
      End If
      If Not RENNONOR.DataLayer.Office_SimpleList.CacheExists(OfficeID_CACHEITEM.CacheItemID) Or OfficeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
        OfficeID_CACHEITEM = Nothing
        Return False
      End If
    End If
    Return True
  End Function


End Module
End Namespace
