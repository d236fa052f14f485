Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers

Namespace Project_DIRKPIPerformance.Details
    ''' <summary>
    ''' Cached data for the filter controls of the Project_DIRKPIPerformanceDetails.
    ''' </summary>
    Friend Module TAB_PROJECT_DIRKPIPERFORMANCE_FILTER_DATA

        ''' <summary>
        ''' The current usable cache item.
        ''' </summary>
        Public Property RoleKPIReportStatusID_CACHEITEM As CacheItem


        ''' <summary>
        ''' Returns true if the data is currently valid, otherwise false.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            'RoleKPIReportStatusID
            If (fields.Project_DIRKPIPerformance_RoleKPIReportStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Filter) Then

                ' This check runs only when the status combo box has the Filter permission type.
                ' Otherwise the method always returns true, whatever the cache holds.
                If (RoleKPIReportStatusID_CACHEITEM Is Nothing) Then
                    Return False
                End If

                'invalidate and rebind the FilterComboBox if the data is expired or does not exist
                If (Not RENNONOR.DataLayer.KPIReportStatus.CacheExists(RoleKPIReportStatusID_CACHEITEM.CacheItemID) Or Date.Compare(RoleKPIReportStatusID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0) Then
                    ' After clearing, every call returns false at the Nothing check until a new
                    ' item is stored. An expiry equal to Date.Now counts as expired.
                    RoleKPIReportStatusID_CACHEITEM = Nothing
                    Return False
                End If

            End If

            'the data is valid
            Return True

        End Function

    End Module
End Namespace
