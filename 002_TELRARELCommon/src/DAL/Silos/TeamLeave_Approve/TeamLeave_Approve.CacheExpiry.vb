' Empties eight CacheItemList collections on RENNONOR.DataLayer, covering user, project, team
' leave, leave allowance and timesheet lists.
Imports TELRAREL.Common.DAL.Helpers
Imports TELRAREL.Common.Helpers

Namespace DAL.Silos.TeamLeave_Approve
Public Class CacheExpiry
  ''' <summary>
  ''' This is shared and parameterless, so callers can drop these caches without an instance.
  ''' </summary>
  Public Shared Sub ExpireProcessRelatedCache()

    RENNONOR.DataLayer.DBUser_Internal.CacheItemList.Clear()
    RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()
    RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
    RENNONOR.DataLayer.TeamLeave.CacheItemList.Clear()
    RENNONOR.DataLayer.TeamLeave_List.CacheItemList.Clear()
    RENNONOR.DataLayer.TeamLeaveAllowance.CacheItemList.Clear()
    RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear()

    RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()

  End Sub
End Class
End Namespace
