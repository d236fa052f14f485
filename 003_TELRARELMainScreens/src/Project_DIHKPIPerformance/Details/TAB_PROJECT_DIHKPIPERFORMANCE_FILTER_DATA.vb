' Keeps the shared CacheItem for the in-house KPI report status filter on the performance tab. It
' is checked against the same KPIReportStatus cache as the by-complexity tab but stored separately
' from it. IsValid requires the item to exist in that cache and expire after now, but only when
' this tab's combo box has View permission; a stale item is cleared.
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main.Screens.Project_DIHKPIPerformance.Details.Project_DIHKPIPerformanceSummaryGrid_DAL

Namespace Project_DIHKPIPerformance.Details
    Friend Module TAB_PROJECT_DIHKPIPERFORMANCE_FILTER_DATA

#Region "Property: CacheItem"

        Public Property InHouseKPIReportStatusID_CACHEITEM As CacheItem

#End Region

#Region "Function: IsValid"

        ''' <summary>
        ''' With any permission other than View, True is returned without looking at the item, even
        ''' when it is Nothing.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            'InHouseKPIReportStatusID_CACHEITEM
            If fields.Project_DIHKPIPerformance_InHouseKPIReportStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
                If InHouseKPIReportStatusID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    ' Or evaluates both conditions, so the cache lookup runs even for an item that
                    ' has already expired.
                    If RENNONOR.DataLayer.KPIReportStatus.CacheExists(InHouseKPIReportStatusID_CACHEITEM.CacheItemID) = False Or
                       InHouseKPIReportStatusID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                        InHouseKPIReportStatusID_CACHEITEM = Nothing 'Make sure to reset to nothing to force AutoQuery new data from item source
                        Return False
                    End If
                End If
            End If

            Return True
        End Function

#End Region

    End Module
End Namespace
