' Holds the cache items behind the team leave list's filter combo boxes and decides whether they
' are still usable. IsValid checks only the filters whose combo box is read-only. For each of
' these, the check fails if the item is missing, if its ID is no longer in the matching data-layer
' cache, or if it has expired. A failing item is set to Nothing before returning False, so later
' calls fail at the Nothing check until a caller stores a new item. The checks run in a fixed
' order and stop at the first failure.
Namespace TeamLeave.List
Friend Module FILTER_PANEL_DATA

#Region "Component Code"

#End Region

#Region "Framework Code"

    ''' <summary>
    ''' Module members are shared, so each property holds one value for the whole application, not
    ''' one per form. Each property pairs with one filter combo box below.
    ''' </summary>
    Public Property LeaveYear_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property LocationID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property TeamMemberUID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property LeaveApproverUID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property LeaveTypeID_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property JobTitleID_CACHEITEM As Common.DAL.Framework.CacheItem

    Public Function IsValid(fields As Fields) As Boolean

        ' A combo box with any other permission type skips its check entirely, so its cache item
        ' may be Nothing or stale without failing validation.
        If fields.LeaveYearFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.READ_ONLY Then
            If LeaveYear_CACHEITEM Is Nothing Then Return False
            ' Or evaluates both conditions, so ExpiryDateTime is read even when the cache entry is
            ' gone. An expiry equal to Date.Now already counts as expired. For example, an item
            ' expiring at 10:00:00 fails a check made at 10:00:00.
            If Not Common.Helpers.RENNONOR.DataLayer.CalendarYear.CacheExists(LeaveYear_CACHEITEM.CacheItemID) Or
                LeaveYear_CACHEITEM.ExpiryDateTime <= Date.Now() Then

                ' Clearing the item means later filters are not examined on this call. Their stale
                ' items stay stored until a later call reaches them.
                LeaveYear_CACHEITEM = Nothing

                Return False

            End If
        End If

        If fields.LocationIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.READ_ONLY Then
            If LocationID_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.RENNONOR.DataLayer.Location.CacheExists(LocationID_CACHEITEM.CacheItemID) Or
                LocationID_CACHEITEM.ExpiryDateTime <= Date.Now() Then

                LocationID_CACHEITEM = Nothing

                Return False

            End If
        End If

        If fields.TeamMemberUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.READ_ONLY Then
            If TeamMemberUID_CACHEITEM Is Nothing Then Return False
            ' Team member and leave approver items are both checked against the same
            ' DBUser_SimpleList cache.
            If Not Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(TeamMemberUID_CACHEITEM.CacheItemID) Or
                TeamMemberUID_CACHEITEM.ExpiryDateTime <= Date.Now() Then

                TeamMemberUID_CACHEITEM = Nothing

                Return False

            End If
        End If

        If fields.LeaveApproverUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.READ_ONLY Then
            If LeaveApproverUID_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(LeaveApproverUID_CACHEITEM.CacheItemID) Or
               LeaveApproverUID_CACHEITEM.ExpiryDateTime <= Date.Now() Then

                LeaveApproverUID_CACHEITEM = Nothing

                Return False

            End If
        End If

        If fields.LeaveTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.READ_ONLY Then
            If LeaveTypeID_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.RENNONOR.DataLayer.TeamLeaveType.CacheExists(LeaveTypeID_CACHEITEM.CacheItemID) Or
                LeaveTypeID_CACHEITEM.ExpiryDateTime <= Date.Now() Then

                LeaveTypeID_CACHEITEM = Nothing

                Return False

            End If
        End If

        If fields.JobTitleIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.READ_ONLY Then
            If JobTitleID_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.RENNONOR.DataLayer.JobTitle.CacheExists(JobTitleID_CACHEITEM.CacheItemID) Or
                JobTitleID_CACHEITEM.ExpiryDateTime <= Date.Now() Then

                JobTitleID_CACHEITEM = Nothing

                Return False

            End If
        End If

        ' This is reached only when every read-only filter has a present, cached and unexpired
        ' item. It is also reached when no filter is read-only.
        Return True

    End Function

#End Region

End Module
End Namespace
