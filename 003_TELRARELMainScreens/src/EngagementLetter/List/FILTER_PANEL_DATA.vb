' Tracks the cache entries behind four filter panel combo boxes and decides whether all of them
' can still be reused. IsValid checks only the combos whose current permission type is VIEW. For
' each one, it fails when the entry is missing, when its cache no longer exists, or when it has
' expired. A stale entry is set to Nothing before returning False, so the caller is left with no
' entry and must reload it. The checks run in a fixed order and stop at the first failure, so
' stale entries after that point stay set until a later call.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Namespace EngagementLetter.List

Module FILTER_PANEL_DATA

    'FILTER_PANEL: CACHE DATA  

    Public Property CalendarYear_CACHEITEM As CacheItem

    ''' <summary>
    ''' TaxContactUID_CACHEITEM and AdminUID_CACHEITEM are both checked against the DBUser_TeamRole
    ''' cache, not a cache of their own.
    ''' </summary>
    Public Property TaxContactUID_CACHEITEM As CacheItem

    Public Property AdminUID_CACHEITEM As CacheItem

    Public Property FilterEngagementLetterStatusID_CACHEITEM As CacheItem



    Public Function IsValid(fields As Fields) As Boolean

        ' A combo with any other permission type skips its check entirely, so its entry may be
        ' Nothing or stale and IsValid can still return True.
        If fields.CalendarYearFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VIEW Then
            If CalendarYear_CACHEITEM Is Nothing Then
                Return False
            Else
                ' Or does not short-circuit, so ExpiryDateTime is read even when CacheExists is
                ' False. Compare returning 0 also fails the check: with an expiry of 10:00 and a
                ' current time of 10:00, the entry counts as expired.
                If Not RENNONOR.DataLayer.CalendarYear.CacheExists(CalendarYear_CACHEITEM.CacheItemID) Or DateTime.Compare(CalendarYear_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                    CalendarYear_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If

        If fields.TaxContactUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VIEW Then
            If TaxContactUID_CACHEITEM Is Nothing Then
                Return False
            Else
                If Not RENNONOR.DataLayer.DBUser_TeamRole.CacheExists(TaxContactUID_CACHEITEM.CacheItemID) Or DateTime.Compare(TaxContactUID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                    TaxContactUID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If

        If fields.AdminUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VIEW Then
            If AdminUID_CACHEITEM Is Nothing Then
                Return False
            Else
                If Not RENNONOR.DataLayer.DBUser_TeamRole.CacheExists(AdminUID_CACHEITEM.CacheItemID) Or DateTime.Compare(AdminUID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                    AdminUID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If

        If fields.FilterEngagementLetterStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.VIEW Then
            If FilterEngagementLetterStatusID_CACHEITEM Is Nothing Then
                Return False
            Else
                If Not RENNONOR.DataLayer.EngagementLetterStatus.CacheExists(FilterEngagementLetterStatusID_CACHEITEM.CacheItemID) Or DateTime.Compare(FilterEngagementLetterStatusID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                    FilterEngagementLetterStatusID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If

        ' Reached only when every VIEW-permitted combo has a live, unexpired entry, or when no
        ' combo has VIEW.
        Return True

    End Function


End Module
End Namespace
