' Empties the cached read lists that a change to a user team role can make stale. Both subs clear
' the same six lists, including this silo's own DBUserTeamRole cache, and are called from the
' Finally blocks of Save and Delete. Any list added to one sub may also need adding to the other.
Imports TELRAREL.Common.DAL.Helpers

Namespace DAL.Silos.DBUserTeamRole

	Public Class CacheExpiry

		Public Shared Sub ExpireSaveRelatedCache()
			TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Internal.CacheItemList.Clear()
			TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()
			TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_TeamRole.CacheItemList.Clear()
			TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUserTeamRole.CacheItemList.Clear()
			TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
			TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
		End Sub

		Public Shared Sub ExpireDeleteRelatedCache()
			TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Internal.CacheItemList.Clear()
			TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_Search.CacheItemList.Clear()
			TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_TeamRole.CacheItemList.Clear()
			TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUserTeamRole.CacheItemList.Clear()
			TELRAREL.Common.Helpers.RENNONOR.DataLayer.Project_AtRiskList.CacheItemList.Clear()
			TELRAREL.Common.Helpers.RENNONOR.DataLayer.DBUser_List.CacheItemList.Clear()
		End Sub
	End Class
End Namespace
