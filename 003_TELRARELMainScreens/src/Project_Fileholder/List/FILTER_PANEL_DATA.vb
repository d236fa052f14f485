' Holds the cached lookup data behind the five filter combo boxes on the list screen's filter
' panel, and decides whether that cached data can still be reused. IsValid checks each combo box
' in a fixed order, but only when that box is read-only. A box that needs its cache item fails the
' check if the item is missing, if the data layer no longer reports its cache, or if it has
' reached its expiry time. A failing item is cleared and False is returned at once, so later boxes
' are not checked. The properties are module-level, so every caller shares one set of cache items.
Namespace Project_Fileholder.List

	Module FILTER_PANEL_DATA

		Public Property AssignedToUID_CACHEITEM As Common.DAL.Framework.CacheItem

		Public Property FilterWorkflowStatusID_CACHEITEM As Common.DAL.Framework.CacheItem

		Public Property TaxAuthorityID_CACHEITEM As Common.DAL.Framework.CacheItem

		Public Property ProjectTypeID_CACHEITEM As Common.DAL.Framework.CacheItem

		Public Property ProjectStatusID_CACHEITEM As Common.DAL.Framework.CacheItem

		Public Function IsValid(fields As Fields) As Boolean

			' Boxes that are not read-only skip this block, so their cache item may be Nothing
			' without failing validation.
			If fields.AssignedToUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.READ_ONLY Then
				If AssignedToUID_CACHEITEM Is Nothing Then Return False
				' Expiry is inclusive: an item expiring at 10:00:00 already fails a check made at
				' exactly 10:00:00.
				If Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(AssignedToUID_CACHEITEM.CacheItemID) = False Or AssignedToUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					' Clearing the item means the next call fails at the Nothing test until a
					' caller assigns a fresh item.
					AssignedToUID_CACHEITEM = Nothing
					Return False
				End If
			End If


			If fields.FilterWorkflowStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.READ_ONLY Then
				If FilterWorkflowStatusID_CACHEITEM Is Nothing Then Return False
				If Common.Helpers.RENNONOR.DataLayer.WorkflowStatus_SimpleList.CacheExists(FilterWorkflowStatusID_CACHEITEM.CacheItemID) = False Or FilterWorkflowStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					FilterWorkflowStatusID_CACHEITEM = Nothing
					Return False
				End If
			End If


			If fields.TaxAuthorityIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.READ_ONLY Then
				If TaxAuthorityID_CACHEITEM Is Nothing Then Return False
				If Common.Helpers.RENNONOR.DataLayer.TaxAuthority.CacheExists(TaxAuthorityID_CACHEITEM.CacheItemID) = False Or TaxAuthorityID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					TaxAuthorityID_CACHEITEM = Nothing
					Return False
				End If
			End If


			If fields.ProjectTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.READ_ONLY Then
				If ProjectTypeID_CACHEITEM Is Nothing Then Return False
				If Common.Helpers.RENNONOR.DataLayer.ProjectType_SimpleList.CacheExists(ProjectTypeID_CACHEITEM.CacheItemID) = False Or ProjectTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					ProjectTypeID_CACHEITEM = Nothing
					Return False
				End If
			End If


			If fields.ProjectStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.READ_ONLY Then
				If ProjectStatusID_CACHEITEM Is Nothing Then Return False
				If Common.Helpers.RENNONOR.DataLayer.ProjectStatus.CacheExists(ProjectStatusID_CACHEITEM.CacheItemID) = False Or ProjectStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					ProjectStatusID_CACHEITEM = Nothing
					Return False
				End If
			End If

			' Reached only when every read-only box has a present, unexpired item whose cache
			' still exists.
			Return True
		End Function

	End Module


End Namespace
