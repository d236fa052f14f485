' Keeps the cache entries behind the Team Leave editor and decides whether they can still be used.
' Because this is a module, its five properties are one shared set for the whole project, not one
' set per screen. IsValid checks the main entry first and then each combo-box entry that has been
' set. It clears the first entry that is missing from its data-layer cache or past its expiry,
' then returns False.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace TeamLeave.Editor

    Friend Module SCREENDATA

        ''' <summary>
        ''' IsValid treats Nothing here as invalid, whereas it skips any combo-box entry below that
        ''' is Nothing.
        ''' </summary>
        Public Property CacheItem As CacheItem
        Public Property LeaveTypeIDComboBox_CACHEITEM As CacheItem
        Public Property LeaveYearComboBox_CACHEITEM As CacheItem
        Public Property TeamMemberUIDComboBox_CACHEITEM As CacheItem
        Public Property TeamHolidayIDComboBox_CACHEITEM As CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            End If
            ' VB's Or evaluates both sides, so ExpiryDateTime is read even when CacheExists has
            ' already failed. An expiry equal to the current instant already counts as stale.
            If Not RENNONOR.DataLayer.TeamLeave.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            ' Each combo-box entry is checked against its own data-layer cache. Because the method
            ' returns on the first failure, entries further down are neither checked nor cleared
            ' in that call.
            If Not LeaveTypeIDComboBox_CACHEITEM Is Nothing Then
                If Not RENNONOR.DataLayer.TeamLeaveType.CacheExists(LeaveTypeIDComboBox_CACHEITEM.CacheItemID) Or LeaveTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    LeaveTypeIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If Not LeaveYearComboBox_CACHEITEM Is Nothing Then
                If Not RENNONOR.DataLayer.CalendarYear.CacheExists(LeaveYearComboBox_CACHEITEM.CacheItemID) Or LeaveYearComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    LeaveYearComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If Not TeamMemberUIDComboBox_CACHEITEM Is Nothing Then
                If Not RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(TeamMemberUIDComboBox_CACHEITEM.CacheItemID) Or TeamMemberUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    TeamMemberUIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            If Not TeamHolidayIDComboBox_CACHEITEM Is Nothing Then
                If Not RENNONOR.DataLayer.TeamHoliday_List.CacheExists(TeamHolidayIDComboBox_CACHEITEM.CacheItemID) Or TeamHolidayIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    TeamHolidayIDComboBox_CACHEITEM = Nothing
                    Return False
                End If
            End If
            Return True
        End Function

    End Module

End Namespace
