' Holds one shared cache item per filter combo box on the legacy project list filter panel, and
' checks whether they can still be used. IsValid walks the combo boxes in a fixed order and checks
' only those whose current permission is Visible. A visible filter passes when its cache item is
' set, is still present in the matching data-layer cache, and has not expired. On the first
' failure IsValid clears that stale item and returns False. The state is module-level, so every
' caller in the assembly shares the same items.
Imports TELRAREL.Common.Helpers

Namespace LegacyProject.List

	Friend Module FILTER_PANEL_DATA

		''' <summary>
		''' The item is assigned outside this module and only cleared here. FileHolder, TaxContact,
		''' Admin and TeamMember items are all checked against the DBUser_SimpleList cache.
		''' </summary>
		Public Property FileHolderUID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
		Public Property FilterTaxYear_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
		Public Property ProjectTypeID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
		Public Property OfficeID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
		Public Property TaxContactUID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
		Public Property AdminUID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
		Public Property ProjectComplexityID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
		Public Property LegacyProjectStatusID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem
		Public Property TeamMemberUID_CACHEITEM As TELRAREL.Common.DAL.Framework.CacheItem

		''' <summary>
		''' Stops at the first failing filter, so later items are neither checked nor cleared in
		''' that call. A hidden filter's item is never inspected, even if it is stale.
		''' </summary>
		Public Function IsValid(fields As Fields) As Boolean

			' Any permission type other than Visible skips the check, so that filter cannot make
			' the result False.
			If (fields.FileHolderUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible) Then

				' A missing item returns False without touching anything else, which signals the
				' caller that the data must be loaded.
				If (FileHolderUID_CACHEITEM Is Nothing) Then Return False

				' The expiry test uses <=, so an item whose expiry equals the current time already
				' counts as expired. For example, expiry 10:00:00 checked at 10:00:00 fails.
				If (Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(FileHolderUID_CACHEITEM.CacheItemID)) Or
					 (FileHolderUID_CACHEITEM.ExpiryDateTime <= Date.Now) Then

					' Clearing the item makes the next call fail at the null check straight away,
					' instead of querying the cache again.
					FileHolderUID_CACHEITEM = Nothing
					Return False

				End If

			End If

			If (fields.FilterTaxYearFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible) Then

				If (FilterTaxYear_CACHEITEM Is Nothing) Then Return False

				' Tax year items are checked against the CalendarYear cache rather than a
				' SimpleList cache.
				If (Not RENNONOR.DataLayer.CalendarYear.CacheExists(FilterTaxYear_CACHEITEM.CacheItemID)) Or
					(FilterTaxYear_CACHEITEM.ExpiryDateTime <= Date.Now) Then

					FilterTaxYear_CACHEITEM = Nothing
					Return False

				End If

			End If

			If (fields.ProjectTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible) Then

				If (ProjectTypeID_CACHEITEM Is Nothing) Then Return False

				If (Not RENNONOR.DataLayer.ProjectType_SimpleList.CacheExists(ProjectTypeID_CACHEITEM.CacheItemID)) Or
					(ProjectTypeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then

					ProjectTypeID_CACHEITEM = Nothing
					Return False

				End If

			End If

			If (fields.OfficeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible) Then

				If (OfficeID_CACHEITEM Is Nothing) Then Return False

				If (Not RENNONOR.DataLayer.Office_SimpleList.CacheExists(OfficeID_CACHEITEM.CacheItemID)) Or
					 (OfficeID_CACHEITEM.ExpiryDateTime <= Date.Now) Then

					OfficeID_CACHEITEM = Nothing
					Return False

				End If

			End If

			If (fields.TaxContactUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible) Then

				If (TaxContactUID_CACHEITEM Is Nothing) Then Return False

				If (Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(TaxContactUID_CACHEITEM.CacheItemID)) Or
					 (TaxContactUID_CACHEITEM.ExpiryDateTime <= Date.Now) Then

					TaxContactUID_CACHEITEM = Nothing
					Return False

				End If

			End If

			If (fields.AdminUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible) Then

				If (AdminUID_CACHEITEM Is Nothing) Then Return False

				If (Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(AdminUID_CACHEITEM.CacheItemID)) Or
					 (AdminUID_CACHEITEM.ExpiryDateTime <= Date.Now) Then

					AdminUID_CACHEITEM = Nothing
					Return False

				End If

			End If

			If (fields.ProjectComplexityIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible) Then

				If (ProjectComplexityID_CACHEITEM Is Nothing) Then Return False

				If (Not RENNONOR.DataLayer.ProjectComplexity.CacheExists(ProjectComplexityID_CACHEITEM.CacheItemID)) Or
					 (ProjectComplexityID_CACHEITEM.ExpiryDateTime <= Date.Now) Then

					ProjectComplexityID_CACHEITEM = Nothing
					Return False

				End If

			End If

			If (fields.LegacyProjectStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible) Then

				If (LegacyProjectStatusID_CACHEITEM Is Nothing) Then Return False

				If (Not RENNONOR.DataLayer.LegacyProjectStatus.CacheExists(LegacyProjectStatusID_CACHEITEM.CacheItemID)) Or
					(LegacyProjectStatusID_CACHEITEM.ExpiryDateTime <= Date.Now) Then

					LegacyProjectStatusID_CACHEITEM = Nothing
					Return False

				End If

			End If

			If (fields.TeamMemberUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Visible) Then

				If (TeamMemberUID_CACHEITEM Is Nothing) Then Return False

				If (Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(TeamMemberUID_CACHEITEM.CacheItemID)) Or
					 (TeamMemberUID_CACHEITEM.ExpiryDateTime <= Date.Now) Then

					TeamMemberUID_CACHEITEM = Nothing
					Return False

				End If

			End If

			' This is reached only when every visible filter has an item that is present in its
			' cache and not expired.
			Return True

		End Function

	End Module

End Namespace
