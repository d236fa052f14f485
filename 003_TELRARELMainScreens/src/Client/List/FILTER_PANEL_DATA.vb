Option Explicit On
Option Infer On
Option Strict On

Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Framework


Namespace Client.List
	''' <summary>
	''' Keeps one module-wide CacheItem handle per client-list filter combo and tells whether the
	''' handles the user can read are still usable. IsValid checks each handle against its
	''' data-layer cache and its expiry time, and sets a stale handle to Nothing, so later calls
	''' return False at that check until the property is assigned again.
	''' </summary>
	Friend Module FILTER_PANEL_DATA
		''' <summary>
		''' Module members are shared, so each handle is one value for the whole assembly and stays
		''' Nothing until assigned.
		''' </summary>
		Public Property OfficeID_CACHEITEM As CacheItem
		Public Property AffiliationID_CACHEITEM As CacheItem
		Public Property TaxContactUID_CACHEITEM As CacheItem
		Public Property AdminUID_CACHEITEM As CacheItem
		Public Property SalespersonUID_CACHEITEM As CacheItem
		''' <summary>
		''' Only combos with READ permission are checked; others pass even with no cached list.
		''' Returns False at the first invalid cache, so later caches stay unchecked and uncleared.
		''' </summary>
		Public Function IsValid(ByVal fields As Fields) As Boolean
			If fields.OfficeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.READ Then
				If OfficeID_CACHEITEM Is Nothing Then
					Return False
				ElseIf Not Common.Helpers.RENNONOR.DataLayer.Office_SimpleList.CacheExists(OfficeID_CACHEITEM.CacheItemID) Or OfficeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					' After clearing, the next call stops at the Is Nothing test above without
					' querying the cache.
					OfficeID_CACHEITEM = Nothing
					Return False
				End If
			End If
			If fields.AffiliationIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.READ Then
				If AffiliationID_CACHEITEM Is Nothing Then
					Return False
				ElseIf Not Common.Helpers.RENNONOR.DataLayer.Affiliation.CacheExists(AffiliationID_CACHEITEM.CacheItemID) Or AffiliationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					AffiliationID_CACHEITEM = Nothing
					Return False
				End If
			End If

			' The tax contact, admin and salesperson handles are all checked against the
			' DBUser_TeamRole cache, each by its own CacheItemID.
			If fields.TaxContactUIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.READ Then
				If TaxContactUID_CACHEITEM Is Nothing Then
					Return False
				ElseIf Not Common.Helpers.RENNONOR.DataLayer.DBUser_TeamRole.CacheExists(TaxContactUID_CACHEITEM.CacheItemID) Or TaxContactUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					TaxContactUID_CACHEITEM = Nothing
					Return False
				End If
			End If
			If fields.AdminUIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.READ Then
				If AdminUID_CACHEITEM Is Nothing Then
					Return False
				ElseIf Not Common.Helpers.RENNONOR.DataLayer.DBUser_TeamRole.CacheExists(AdminUID_CACHEITEM.CacheItemID) Or AdminUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					AdminUID_CACHEITEM = Nothing
					Return False
				End If
			End If
			If fields.SalespersonUIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.READ Then
				If SalespersonUID_CACHEITEM Is Nothing Then
					Return False
				ElseIf Not Common.Helpers.RENNONOR.DataLayer.DBUser_TeamRole.CacheExists(SalespersonUID_CACHEITEM.CacheItemID) Or SalespersonUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
					SalespersonUID_CACHEITEM = Nothing
					Return False
				End If
			End If

			' Also reached when none of the five combos has READ permission.
			Return True
		End Function
	End Module
End Namespace
