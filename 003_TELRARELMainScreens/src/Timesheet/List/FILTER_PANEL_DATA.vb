' Keeps one shared cache item per timesheet-list filter combo box and decides whether the panel's
' cached lookup data can be reused. IsValid checks the eight combos in a fixed order. A combo
' whose current permission is NoAccess is skipped; otherwise its item must be set, still reported
' by the matching data-layer CacheExists, and not yet expired. The first failing check clears that
' item, if it was set, and returns False, so the items after it are not examined on that call.
' Because these are module properties, every caller in the application shares the same items.
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers

Namespace Timesheet.List
Friend Module FILTER_PANEL_DATA

#Region "CacheItem"
    ''' <summary>
    ''' Each item pairs with one combo and is tested against its own data-layer list: this one
    ''' against CalendarYear, and the others against the list named in their IsValid block.
    ''' </summary>
    Public Property TimesheetYear_CACHEITEM As DAL.Framework.CacheItem

    Public Property TeamMemberUID_CACHEITEM As DAL.Framework.CacheItem

    Public Property TimesheetTypeID_CACHEITEM As DAL.Framework.CacheItem

    Public Property ProjectID_CACHEITEM As DAL.Framework.CacheItem

    Public Property TimesheetSubTypeID_CACHEITEM As DAL.Framework.CacheItem

    Public Property CostCentreID_CACHEITEM As DAL.Framework.CacheItem

    Public Property LocationID_CACHEITEM As DAL.Framework.CacheItem

    Public Property OfficeID_CACHEITEM As DAL.Framework.CacheItem
#End Region

#Region "Properties - Methods"
    ''' <summary>
    ''' Returns True only when every combo the user may access has a live cache item; combos with
    ''' NoAccess need no item at all.
    ''' </summary>
    Public Function IsValid(fields As Fields) As Boolean
        Dim result As Boolean = True

        ' Skipping here means a missing or stale year item never makes the panel invalid for a
        ' user who cannot see this combo.
        If fields.TimesheetYearFilterComboBox.ControlPermissions.IsCurrentPermissionType_NoAccess Then
            'Do nothing 
        Else
            ' A never-set item fails here and leaves nothing to clear.
            If TimesheetYear_CACHEITEM Is Nothing Then Return False
            ' Or evaluates both sides, and the expiry test uses <=, so an item whose
            ' ExpiryDateTime equals Date.Now already counts as expired.
            If Not RENNONOR.DataLayer.CalendarYear.CacheExists(TimesheetYear_CACHEITEM.CacheItemID) Or TimesheetYear_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ' Clearing the item makes later calls stop at the Is Nothing check until a new
                ' item is assigned.
                TimesheetYear_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.TeamMemberUIDFilterComboBox.ControlPermissions.IsCurrentPermissionType_NoAccess Then
            'Do nothing 
        Else
            If TeamMemberUID_CACHEITEM Is Nothing Then Return False
            If Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(TeamMemberUID_CACHEITEM.CacheItemID) Or TeamMemberUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                TeamMemberUID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.TimesheetTypeIDFilterComboBox.ControlPermissions.IsCurrentPermissionType_NoAccess Then
            'Do nothing 
        Else
            If TimesheetTypeID_CACHEITEM Is Nothing Then Return False
            If Not RENNONOR.DataLayer.TimesheetType.CacheExists(TimesheetTypeID_CACHEITEM.CacheItemID) Or TimesheetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                TimesheetTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ProjectIDFilterComboBox.ControlPermissions.IsCurrentPermissionType_NoAccess Then
            'Do nothing 
        Else
            If ProjectID_CACHEITEM Is Nothing Then Return False
            If Not RENNONOR.DataLayer.Project_SimpleList.CacheExists(ProjectID_CACHEITEM.CacheItemID) Or ProjectID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ProjectID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.TimesheetSubTypeIDFilterComboBox.ControlPermissions.IsCurrentPermissionType_NoAccess Then
            'Do nothing 
        Else
            If TimesheetSubTypeID_CACHEITEM Is Nothing Then Return False
            If Not RENNONOR.DataLayer.TimesheetSubType.CacheExists(TimesheetSubTypeID_CACHEITEM.CacheItemID) Or TimesheetSubTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                TimesheetSubTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.CostCentreIDFilterComboBox.ControlPermissions.IsCurrentPermissionType_NoAccess Then
            'Do nothing 
        Else
            If CostCentreID_CACHEITEM Is Nothing Then Return False
            If Not RENNONOR.DataLayer.CostCentre.CacheExists(CostCentreID_CACHEITEM.CacheItemID) Or CostCentreID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                CostCentreID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.LocationIDFilterComboBox.ControlPermissions.IsCurrentPermissionType_NoAccess Then
            'Do nothing 
        Else
            If LocationID_CACHEITEM Is Nothing Then Return False
            If Not RENNONOR.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or LocationID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                LocationID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.OfficeIDFilterComboBox.ControlPermissions.IsCurrentPermissionType_NoAccess Then
            'Do nothing 
        Else
            If OfficeID_CACHEITEM Is Nothing Then Return False
            If Not RENNONOR.DataLayer.Office_SimpleList.CacheExists(OfficeID_CACHEITEM.CacheItemID) Or OfficeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                OfficeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        ' result is never changed, so reaching here means all accessible combos passed.
        Return result
    End Function
#End Region

End Module
End Namespace
