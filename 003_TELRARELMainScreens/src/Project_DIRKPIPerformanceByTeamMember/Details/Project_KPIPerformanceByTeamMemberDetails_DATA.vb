' Keeps module-level cache handles for the lookup data behind this screen's filter combo boxes,
' plus a parameter object describing how the screen was opened. The two IsValid functions decide
' whether that cached lookup data can still be used. They check in a fixed order and return False
' at the first handle that is missing, evicted or expired, clearing a stale handle so it reads
' Nothing afterwards. Because the handles are module properties, every caller in the assembly
' shares them rather than each form instance holding its own. SpawnParameters collects optional
' opening values and records, through two flags, whether any of them was supplied.
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer

Namespace Project_DIRKPIPerformanceByTeamMember.Details

	''' <summary>
	''' Each handle pairs one filter combo box with the data-layer list whose CacheExists IsValid
	''' consults for it.
	''' </summary>
	Friend Module FILTER_PANEL_DATA

		Public Property TeamRoleID_CACHEITEM As CacheItem
		Public Property TeamMemberUID_CACHEITEM As CacheItem
		Public Property JobTitleGroupID_CACHEITEM As CacheItem
		Public Property ParentUserGroupID_CACHEITEM As CacheItem
		Public Property OfficeID_CACHEITEM As CacheItem
		Public Property WorkflowTypeID_CACHEITEM As CacheItem

		''' <summary>
		''' Checks team role, team member, job title group, parent user group, office and workflow
		''' type in that order, and stops at the first failure. After one call only that first stale
		''' handle is cleared, and a later stale handle is only found on a later call. A filter
		''' whose combo box permission is anything but Normal is skipped entirely, so its handle may
		''' be Nothing without making the result False.
		''' </summary>
		Public Function IsValid(fields As Fields) As Boolean

			' Only a Normal-permission combo box needs its lookup data; any other permission state
			' skips this whole block.
			If fields.TeamRoleIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
				' Nothing means no lookup data is cached, which fails without changing any state.
				If TeamRoleID_CACHEITEM Is Nothing Then
					Return False
				ElseIf Not RENNONOR.DataLayer.TeamRole.CacheExists(TeamRoleID_CACHEITEM.CacheItemID) Or TeamRoleID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					' Clearing the handle makes the next call fail at the Nothing test without
					' asking the data layer again.
					TeamRoleID_CACHEITEM = Nothing
					Return False
				End If
			End If

			If fields.TeamMemberUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
				If TeamMemberUID_CACHEITEM Is Nothing Then
					Return False
				ElseIf Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(TeamMemberUID_CACHEITEM.CacheItemID) Or TeamMemberUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					TeamMemberUID_CACHEITEM = Nothing
					Return False
				End If
			End If

			If fields.JobTitleGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
				If JobTitleGroupID_CACHEITEM Is Nothing Then
					Return False
				ElseIf Not RENNONOR.DataLayer.JobTitleGroup.CacheExists(JobTitleGroupID_CACHEITEM.CacheItemID) Or JobTitleGroupID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					JobTitleGroupID_CACHEITEM = Nothing
					Return False
				End If
			End If

			If fields.ParentUserGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
				If ParentUserGroupID_CACHEITEM Is Nothing Then
					Return False
				ElseIf Not RENNONOR.DataLayer.ParentUserGroup.CacheExists(ParentUserGroupID_CACHEITEM.CacheItemID) Or ParentUserGroupID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					ParentUserGroupID_CACHEITEM = Nothing
					Return False
				End If
			End If
			If fields.OfficeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
				If OfficeID_CACHEITEM Is Nothing Then
					Return False
				ElseIf Not RENNONOR.DataLayer.Office_SimpleList.CacheExists(OfficeID_CACHEITEM.CacheItemID) Or OfficeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					OfficeID_CACHEITEM = Nothing
					Return False
				End If
			End If
			If fields.WorkflowTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
				If WorkflowTypeID_CACHEITEM Is Nothing Then
					Return False
				ElseIf Not RENNONOR.DataLayer.WorkflowType.CacheExists(WorkflowTypeID_CACHEITEM.CacheItemID) Or WorkflowTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					WorkflowTypeID_CACHEITEM = Nothing
					Return False
				End If
			End If

			' Reached only when every Normal-permission filter has a present, still cached,
			' unexpired handle.
			Return True
		End Function
	End Module

	''' <summary>
	''' Applies the same validation pattern to the tab's single report-status filter.
	''' </summary>
	Friend Module TAB_PROJECT_DIRKPIPERFORMANCEBYTEAMMEMBER_FILTER_DATA

		Public Property RoleKPIReportStatusID_CACHEITEM As CacheItem

		''' <summary>
		''' Returns True when the report-status combo box is not Normal, or when its handle is
		''' present, still known to the KPI report status cache and unexpired; a stale handle is
		''' cleared before False is returned.
		''' </summary>
		Public Function IsValid(fields As Fields) As Boolean

			If fields.Project_DIRKPIPerformanceByTeamMember_RoleKPIReportStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Normal Then
				If RoleKPIReportStatusID_CACHEITEM Is Nothing Then
					Return False
				ElseIf Not RENNONOR.DataLayer.KPIReportStatus.CacheExists(RoleKPIReportStatusID_CACHEITEM.CacheItemID) Or RoleKPIReportStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					RoleKPIReportStatusID_CACHEITEM = Nothing
					Return False
				End If
			End If

			Return True

		End Function
	End Module

	''' <summary>
	''' Each setter stores its value and may raise the two flags. The flags are only ever set to
	''' True here, so a later assignment of Nothing or False never lowers a flag that was already
	''' raised.
	''' </summary>
	Public Class SpawnParameters
		Implements ISpawnParameters


		Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

		''' <summary>
		''' Raised by the same values as HasSpawnCallValue, except
		''' IsProject_DIRKPIPerformanceByTeamMemberTab, which never touches this flag.
		''' </summary>
		Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

		''' <summary>
		''' For the Date? and Integer? properties any non-Nothing value raises both flags, including
		''' an Integer 0.
		''' </summary>
		Public Property DateFrom As Date?
			Get
				Return _DateFrom
			End Get
			Set(value As Date?)
				_DateFrom = value

				If value IsNot Nothing Then
					HasSpawnCallValue = True
				End If

				If value IsNot Nothing Then
					HasVisibleFilterSpawnCallValue = True
				End If
			End Set
		End Property
		Private _DateFrom As Date?


		Public Property DateTo As Date?
			Get
				Return _DateTo
			End Get
			Set(value As Date?)
				_DateTo = value

				If value IsNot Nothing Then
					HasSpawnCallValue = True
				End If

				If value IsNot Nothing Then
					HasVisibleFilterSpawnCallValue = True
				End If
			End Set
		End Property
		Private _DateTo As Date?


		''' <summary>
		''' For the Boolean? properties only True raises the flags; False and Nothing are stored but
		''' leave the flags unchanged.
		''' </summary>
		Public Property HasNoParentProject As Boolean?
			Get
				Return _HasNoParentProject
			End Get
			Set(value As Boolean?)
				_HasNoParentProject = value
				If value IsNot Nothing Then
					If CBool(value) Then
						HasSpawnCallValue = True
					End If
				End If
				If value IsNot Nothing Then
					If CBool(value) Then
						HasVisibleFilterSpawnCallValue = True
					End If
				End If
			End Set
		End Property
		''' <summary>
		''' The False initializer bypasses the setter, so a new instance starts with both flags
		''' False.
		''' </summary>
		Private _HasNoParentProject As Boolean? = False

		''' <summary>
		''' Raises only HasSpawnCallValue, so setting this alone to True leaves
		''' HasVisibleFilterSpawnCallValue False.
		''' </summary>
		Public Property IsProject_DIRKPIPerformanceByTeamMemberTab As Boolean?
			Get
				Return _IsProject_DIRKPIPerformanceByTeamMemberTab
			End Get
			Set(value As Boolean?)
				_IsProject_DIRKPIPerformanceByTeamMemberTab = value
				If value IsNot Nothing Then
					If CBool(value) Then
						HasSpawnCallValue = True
					End If
				End If
			End Set
		End Property
		Private _IsProject_DIRKPIPerformanceByTeamMemberTab As Boolean? = False

		Public Property IsTeamMemberActive As Boolean?
			Get
				Return _IsTeamMemberActive
			End Get
			Set(value As Boolean?)
				_IsTeamMemberActive = value
				If value IsNot Nothing Then
					If CBool(value) Then
						HasSpawnCallValue = True
					End If
				End If
				If value IsNot Nothing Then
					If CBool(value) Then
						HasVisibleFilterSpawnCallValue = True
					End If
				End If
			End Set
		End Property
		Private _IsTeamMemberActive As Boolean? = False


		Public Property JobTitleGroupID As Integer?
			Get
				Return _JobTitleGroupID
			End Get
			Set(value As Integer?)
				_JobTitleGroupID = value

				If value IsNot Nothing Then
					HasSpawnCallValue = True
				End If

				If value IsNot Nothing Then
					HasVisibleFilterSpawnCallValue = True
				End If
			End Set
		End Property
		Private _JobTitleGroupID As Integer?

		Public Property OfficeID As Integer?
			Get
				Return _OfficeID
			End Get
			Set(value As Integer?)
				_OfficeID = value
				If value IsNot Nothing Then
					HasSpawnCallValue = True
				End If

				If value IsNot Nothing Then
					HasVisibleFilterSpawnCallValue = True
				End If
			End Set
		End Property
		Private _OfficeID As Integer?


		Public Property TeamMemberUID As Integer?
			Get
				Return _TeamMemberUID
			End Get
			Set(value As Integer?)
				_TeamMemberUID = value

				If value IsNot Nothing Then
					HasSpawnCallValue = True
				End If

				If value IsNot Nothing Then
					HasVisibleFilterSpawnCallValue = True
				End If
			End Set
		End Property
		Private _TeamMemberUID As Integer?


		Public Property TeamRoleID As Integer?
			Get
				Return _TeamRoleID
			End Get
			Set(value As Integer?)
				_TeamRoleID = value

				If value IsNot Nothing Then
					HasSpawnCallValue = True
				End If

				If value IsNot Nothing Then
					HasVisibleFilterSpawnCallValue = True
				End If
			End Set
		End Property
		Private _TeamRoleID As Integer?


		Public Property WorkflowTypeID As Integer?
			Get
				Return _WorkflowTypeID
			End Get
			Set(value As Integer?)
				_WorkflowTypeID = value

				If value IsNot Nothing Then
					HasSpawnCallValue = True
				End If

				If value IsNot Nothing Then
					HasVisibleFilterSpawnCallValue = True
				End If
			End Set
		End Property
		Private _WorkflowTypeID As Integer?


	End Class

End Namespace
