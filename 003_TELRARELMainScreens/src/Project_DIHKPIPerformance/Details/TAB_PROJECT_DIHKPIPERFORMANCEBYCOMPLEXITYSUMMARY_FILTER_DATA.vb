' Keeps the shared CacheItem for the in-house KPI report status filter on the by-complexity
' summary tab and checks whether it can be reused. IsValid checks the item only when that tab's
' combo box has View permission. The item must exist in the KPIReportStatus cache and expire after
' the current time; a stale item is cleared so the data is loaded again.
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main.Screens.Project_DIHKPIPerformance.Details.Project_DIHKPIPerformanceSummaryGrid_DAL

Namespace Project_DIHKPIPerformance.Details
    Friend Module TAB_PROJECT_DIHKPIPERFORMANCEBYCOMPLEXITYSUMMARY_FILTER_DATA

#Region "Property: CacheItem"

        Public Property InHouseKPIReportStatusID_CACHEITEM As CacheItem

#End Region

#Region "Function: IsValid"

        ''' <summary>
        ''' With any permission other than View, the check is skipped and True is returned even when
        ''' the item is Nothing.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            'InHouseKPIReportStatusID_CACHEITEM
            If fields.Project_DIHKPIPerformanceByComplexitySummary_InHouseKPIReportStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
                If InHouseKPIReportStatusID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    ' An item whose ExpiryDateTime equals Date.Now is treated as expired.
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
