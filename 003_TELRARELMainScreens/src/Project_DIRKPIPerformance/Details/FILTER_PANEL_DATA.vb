Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace Project_DIRKPIPerformance.Details
    ''' <summary>
    ''' Cached data for the filter controls of the Project_DIRKPIPerformanceDetails.
    ''' </summary>
    Friend Module FILTER_PANEL_DATA

        ''' <summary>
        ''' The current usable cache item for the TeamRole FilterComboBox.
        ''' </summary>
        Public Property TeamRoleID_CACHEITEM As CacheItem

        ''' <summary>
        ''' The current usable cache item for the Office FilterComboBox.
        ''' </summary>
        Public Property OfficeID_CACHEITEM As CacheItem

        ''' <summary>
        ''' The current usable cache item for the WorkflowType FilterComboBox.
        ''' </summary>
        Public Property WorkflowTypeID_CACHEITEM As CacheItem


        ''' <summary>
        ''' Returns true if the data is currently valid, otherwise false.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            'TeamRoleID
            If (fields.TeamRoleIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Filter) Then

                ' Only combo boxes whose permission type is Filter are checked. Under any other
                ' permission type, that cache item is ignored and can never make this method
                ' return false.
                If (TeamRoleID_CACHEITEM Is Nothing) Then
                    Return False
                End If

                'invalidate and rebind the FilterComboBox if the data is expired or does not exist
                If (Not RENNONOR.DataLayer.TeamRole.CacheExists(TeamRoleID_CACHEITEM.CacheItemID) Or Date.Compare(TeamRoleID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
                    ' Checks stop at the first failure. A stale Office or WorkflowType item is
                    ' therefore not cleared in this call, only on a later call that gets past
                    ' TeamRole.
                    TeamRoleID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            'OfficeID
            If (fields.OfficeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Filter) Then

                ' Office is checked only after TeamRole passes or is skipped, so the order of
                ' these blocks decides which item gets cleared.
                If (OfficeID_CACHEITEM Is Nothing) Then
                    Return False
                End If

                'invalidate and rebind the FilterComboBox if the data is expired or does not exist
                If (Not RENNONOR.DataLayer.Office_SimpleList.CacheExists(OfficeID_CACHEITEM.CacheItemID) Or Date.Compare(OfficeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
                    ' An expiry equal to Date.Now counts as expired, as with the other caches.
                    OfficeID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            'WorkflowTypeID
            If (fields.WorkflowTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Filter) Then

                If (WorkflowTypeID_CACHEITEM Is Nothing) Then
                    Return False
                End If

                'invalidate and rebind the FilterComboBox if the data is expired or does not exist
                If (Not RENNONOR.DataLayer.WorkflowType.CacheExists(WorkflowTypeID_CACHEITEM.CacheItemID) Or Date.Compare(WorkflowTypeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
                    WorkflowTypeID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            'the data is valid
            Return True

        End Function

    End Module
End Namespace
