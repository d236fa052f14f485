' Keeps the cache entries for the user details record and for each combo box list on the screen,
' and reports whether all of them can still be reused. IsValid requires the main record entry.
' Each combo entry is optional and is checked against the data-layer cache its list came from. The
' three user-picker combos share the DBUser_SimpleList cache, each through its own entry ID. The
' first entry found missing from its cache or past its expiry is set to Nothing and False is
' returned, leaving any later entries set and unchecked. As module properties, these values are
' shared across the project.
Imports TELRAREL.Common.BER.Screens.DBUser.Details
Imports TELRAREL.Common.BO
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace DBUser.Details
    Friend Module SCREENDATA

        ''' <summary>
        ''' The record entry is checked against the DBUser_Internal cache, not the simple-list cache
        ''' the user combos use.
        ''' </summary>
        Public Property CacheItem As CacheItem

        Public Property AlternativeLeaveApproverUIDComboBox_CACHEITEM As CacheItem

        Public Property CoachUIDComboBox_CACHEITEM As CacheItem

        Public Property JobTitleIDComboBox_CACHEITEM As CacheItem

        Public Property LeaveApproverUIDComboBox_CACHEITEM As CacheItem

        Public Property LocationIDComboBox_CACHEITEM As CacheItem

        Public Property UserGroupIDComboBox_CACHEITEM As CacheItem

        Public Property UserRoleIDComboBox_CACHEITEM As CacheItem

        Public Property WorkPatternIDComboBox_CACHEITEM As CacheItem

#Region " ISVALID "

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            ' An expiry exactly equal to DateTime.Now counts as stale.
            If (Not DataLayer.DBUser_Internal.CacheExists(CacheItem.CacheItemID)) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If

            ' AndAlso keeps the cache lookup from running on an unset entry. Inside the brackets,
            ' Or evaluates both the existence check and the expiry check.
            If AlternativeLeaveApproverUIDComboBox_CACHEITEM IsNot Nothing AndAlso ((Not DataLayer.DBUser_SimpleList.CacheExists(AlternativeLeaveApproverUIDComboBox_CACHEITEM.CacheItemID)) Or AlternativeLeaveApproverUIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                AlternativeLeaveApproverUIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            If CoachUIDComboBox_CACHEITEM IsNot Nothing AndAlso ((Not DataLayer.DBUser_SimpleList.CacheExists(CoachUIDComboBox_CACHEITEM.CacheItemID)) Or CoachUIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                CoachUIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            If JobTitleIDComboBox_CACHEITEM IsNot Nothing AndAlso ((Not DataLayer.JobTitle.CacheExists(JobTitleIDComboBox_CACHEITEM.CacheItemID)) Or JobTitleIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                JobTitleIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            ' Same DBUser_SimpleList cache as the alternative approver and coach combos; only the
            ' entry ID differs.
            If LeaveApproverUIDComboBox_CACHEITEM IsNot Nothing AndAlso ((Not DataLayer.DBUser_SimpleList.CacheExists(LeaveApproverUIDComboBox_CACHEITEM.CacheItemID)) Or LeaveApproverUIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                LeaveApproverUIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            If LocationIDComboBox_CACHEITEM IsNot Nothing AndAlso ((Not DataLayer.Location.CacheExists(LocationIDComboBox_CACHEITEM.CacheItemID)) Or LocationIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                LocationIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            If UserGroupIDComboBox_CACHEITEM IsNot Nothing AndAlso ((Not DataLayer.UserGroup.CacheExists(UserGroupIDComboBox_CACHEITEM.CacheItemID)) Or UserGroupIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                UserGroupIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            If UserRoleIDComboBox_CACHEITEM IsNot Nothing AndAlso ((Not DataLayer.DBUserRole.CacheExists(UserRoleIDComboBox_CACHEITEM.CacheItemID)) Or UserRoleIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                UserRoleIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            If WorkPatternIDComboBox_CACHEITEM IsNot Nothing AndAlso ((Not DataLayer.WorkPattern.CacheExists(WorkPatternIDComboBox_CACHEITEM.CacheItemID)) Or WorkPatternIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                WorkPatternIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            ' Reached only when the record entry passes and every combo entry that is set passes.
            Return True
        End Function

#End Region

    End Module
End Namespace
