' Empties the cached read results of other data-access classes held by the shared DataLayer, so
' their next reads query the database again. Save clears eleven caches. Delete clears six, all of
' which Save also clears.
Namespace DAL.Silos.TeamLeaveBlackout
Public Class CacheExpiry

	''' <summary>
	''' Beyond the delete set, this also clears the user, user search, user list, project at-risk
	''' and timesheet list caches.
	''' </summary>
	Public Shared Sub ExpireSaveRelatedCache()
		Helpers.RENNONOR.DataLayer.DBUser_Internal.CacheItemList.Clear
		Helpers.RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear
		Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear
		Helpers.RENNONOR.DataLayer.TeamHoliday.CacheItemList.Clear
		Helpers.RENNONOR.DataLayer.TeamHoliday_List.CacheItemList.Clear
		Helpers.RENNONOR.DataLayer.TeamLeave.CacheItemList.Clear
		Helpers.RENNONOR.DataLayer.TeamLeave_List.CacheItemList.Clear
		Helpers.RENNONOR.DataLayer.TeamLeaveAllowance.CacheItemList.Clear
		Helpers.RENNONOR.DataLayer.TeamLeaveBlackout.CacheItemList.Clear
		Helpers.RENNONOR.DataLayer.Timesheet_List.CacheItemList.Clear
		Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear
	End Sub

	''' <summary>
	''' Only the holiday, leave, allowance and blackout caches are cleared.
	''' </summary>
	Public Shared Sub ExpireDeleteRelatedCache()
		Helpers.RENNONOR.DataLayer.TeamHoliday.CacheItemList.Clear
		Helpers.RENNONOR.DataLayer.TeamHoliday_List.CacheItemList.Clear
		Helpers.RENNONOR.DataLayer.TeamLeave.CacheItemList.Clear
		Helpers.RENNONOR.DataLayer.TeamLeave_List.CacheItemList.Clear
		Helpers.RENNONOR.DataLayer.TeamLeaveAllowance.CacheItemList.Clear
		Helpers.RENNONOR.DataLayer.TeamLeaveBlackout.CacheItemList.Clear
	End Sub

End Class
End Namespace
