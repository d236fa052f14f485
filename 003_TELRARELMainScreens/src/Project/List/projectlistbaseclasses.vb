' Keeps cached lookup data for a project list screen and its filter panel, plus the values used to
' open that screen with preset filters. Grid_DATA and FILTER_PANEL_DATA are modules, so their
' cache items are shared by every caller in the process. Their IsValid functions check each held
' item against the matching data layer cache and its expiry time, and set any stale item to
' Nothing so that the caller knows to load it again. SpawnParameters raises its two flags whenever
' one of its nullable values is set to a non-null value.
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace Project.List

#Region "GridData"
''' <summary>
''' Shared state for the grid: CacheItem lasts as long as the process, so it survives across
''' openings of the screen until IsValid clears it.
''' </summary>
Module Grid_DATA
    Public Property CacheItem As Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Returns True only when CacheItem is set, its ID still exists in the Project_List cache, and
    ''' its expiry is strictly later than now. A false result has a side effect: a stale item is
    ''' cleared.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        ' Or does not short-circuit, so both sides are evaluated; the Nothing check above keeps
        ' the expiry read from failing.
        If DataLayer.Project_List.CacheExists(CacheItem.CacheItemID) = False _
        Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' Clearing the item makes later calls fail at the first check until a fresh item is
            ' assigned.
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function
End Module
#End Region


''' <summary>
''' Shared filter panel state, with one cache item per filter combo box.
''' </summary>
Module FILTER_PANEL_DATA

#Region "Properties"

#Region "Cache Items"
    ''' <summary>
    ''' TaxContact and Admin items are checked against DBUser_TeamRole, AssignedTo and TeamMember
    ''' against DBUser_SimpleList, and every other item against its own data layer cache.
    ''' </summary>
    Public Property TaxContactUID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property AdminUID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property FilterWorkflowStatusID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property FilterTaxYear_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property TaxAuthorityID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property ProjectTypeID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property OfficeID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property ProjectComplexityID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property AssignedToUID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property TeamMemberUID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property ProjectStatusID_CACHEITEM As Common.DAL.Framework.CacheItem
#End Region

#End Region

#Region "Methods"

    ''' <summary>
    ''' Checks the combos in a fixed order and returns False at the first item that fails, so items
    ''' later in the order are neither checked nor cleared on that call. A combo whose permission is
    ''' not ReadOnly_From_DB is skipped, so a Nothing item for it does not fail. For example, if
    ''' only the Office combo reads from the database and OfficeID_CACHEITEM expired a second ago,
    ''' that item is cleared and False is returned.
    ''' </summary>
    Public Function IsValid(ByVal fields As Fields) As Boolean

        ' Each block below repeats the Grid_DATA check for one combo: the item must be present,
        ' must exist in the cache, and must not have expired.
        If fields.TaxContactUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly_From_DB Then
            If TaxContactUID_CACHEITEM Is Nothing Then Return False
            If DataLayer.DBUser_TeamRole.CacheExists(TaxContactUID_CACHEITEM.CacheItemID) = False _
            Or TaxContactUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                TaxContactUID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.AdminUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly_From_DB Then
            If AdminUID_CACHEITEM Is Nothing Then Return False
            If DataLayer.DBUser_TeamRole.CacheExists(AdminUID_CACHEITEM.CacheItemID) = False _
            Or AdminUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AdminUID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.FilterWorkflowStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly_From_DB Then
            If FilterWorkflowStatusID_CACHEITEM Is Nothing Then Return False
            If DataLayer.WorkflowStatus_SimpleList.CacheExists(FilterWorkflowStatusID_CACHEITEM.CacheItemID) = False _
            Or FilterWorkflowStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                FilterWorkflowStatusID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.FilterTaxYearFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly_From_DB Then
            If FilterTaxYear_CACHEITEM Is Nothing Then Return False
            If DataLayer.CalendarYear.CacheExists(FilterTaxYear_CACHEITEM.CacheItemID) = False _
            Or FilterTaxYear_CACHEITEM.ExpiryDateTime <= Date.Now Then
                FilterTaxYear_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.TaxAuthorityIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly_From_DB Then
            If TaxAuthorityID_CACHEITEM Is Nothing Then Return False
            If DataLayer.TaxAuthority.CacheExists(TaxAuthorityID_CACHEITEM.CacheItemID) = False _
            Or TaxAuthorityID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                TaxAuthorityID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ProjectTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly_From_DB Then
            If ProjectTypeID_CACHEITEM Is Nothing Then Return False
            If DataLayer.ProjectType_SimpleList.CacheExists(ProjectTypeID_CACHEITEM.CacheItemID) = False _
            Or ProjectTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProjectTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.OfficeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly_From_DB Then
            If OfficeID_CACHEITEM Is Nothing Then Return False
            If DataLayer.Office_SimpleList.CacheExists(OfficeID_CACHEITEM.CacheItemID) = False _
            Or OfficeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                OfficeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ProjectComplexityIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly_From_DB Then
            If ProjectComplexityID_CACHEITEM Is Nothing Then Return False
            If DataLayer.ProjectComplexity.CacheExists(ProjectComplexityID_CACHEITEM.CacheItemID) = False _
            Or ProjectComplexityID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProjectComplexityID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.AssignedToUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly_From_DB Then
            If AssignedToUID_CACHEITEM Is Nothing Then Return False
            If DataLayer.DBUser_SimpleList.CacheExists(AssignedToUID_CACHEITEM.CacheItemID) = False _
            Or AssignedToUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AssignedToUID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.TeamMemberUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly_From_DB Then
            If TeamMemberUID_CACHEITEM Is Nothing Then Return False
            If DataLayer.DBUser_SimpleList.CacheExists(TeamMemberUID_CACHEITEM.CacheItemID) = False _
            Or TeamMemberUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                TeamMemberUID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ProjectStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly_From_DB Then
            If ProjectStatusID_CACHEITEM Is Nothing Then Return False
            If DataLayer.ProjectStatus.CacheExists(ProjectStatusID_CACHEITEM.CacheItemID) = False _
            Or ProjectStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProjectStatusID_CACHEITEM = Nothing
                Return False
            End If
        End If
        ' Reached when every database-backed combo has a live item, or when no combo is
        ' database-backed.
        Return True
    End Function

#End Region

End Module

#Region "Spawn Parameters"

''' <summary>
''' Carries values for opening the project list screen. Its two flags report whether any value was
''' supplied.
''' </summary>
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    ''' <summary>
    ''' Both flags start False, so a new instance counts as not carrying any spawn value.
    ''' </summary>
    Public Sub New()
        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False
    End Sub

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' A non-null value raises both flags. Setting Nothing stores Nothing but leaves the flags as
    ''' they are, so after ClientID = 5 and then ClientID = Nothing, HasSpawnCallValue is still
    ''' True.
    ''' </summary>
    Public Overloads Property ClientID As Integer?
        Set(value As Integer?)
            _ClientID = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
        Get
            Return _ClientID
        End Get
    End Property
    Private _ClientID As Integer? = Nothing
    ''' <summary>
    ''' Works the same way as ClientID: any non-null tax year sets both flags, and the flags are
    ''' never lowered again here.
    ''' </summary>
    Public Overloads Property FilterTaxYear As Integer?
        Set(value As Integer?)
            _FilterTaxYear = value
            If value.HasValue Then HasSpawnCallValue = True
            If value.HasValue Then HasVisibleFilterSpawnCallValue = True
        End Set
        Get
            Return _FilterTaxYear
        End Get
    End Property
    Private _FilterTaxYear As Integer? = Nothing
End Class

#End Region

End Namespace
