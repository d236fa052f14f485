' Keeps the cached lookup data for four filter combo boxes on the panel and decides whether that
' data can still be reused. Each property holds a CacheItem. IsValid checks each item against its
' data-layer cache and its expiry time, and clears a stale item so the data gets loaded again. The
' checks run in a fixed order: ProjectComplexityID, OfficeID_ServiceLineID, OfficeID, then
' WorkflowTypeID. They stop at the first failure, so later items are neither checked nor cleared
' on that call. Because this is a module, each property holds one value for the whole application
' rather than one per form.
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main.Screens.Project_DIHKPIPerformance.Details.Project_DIHKPIPerformanceSummaryGrid_DAL

Namespace Project_DIHKPIPerformance.Details
    Friend Module FILTER_PANEL_DATA

#Region "Property: CacheItem"

        ''' <summary>
        ''' Each CacheItem pairs a CacheItemID, used to look up the data-layer cache, with an
        ''' ExpiryDateTime; Nothing means no usable cached data for that combo box.
        ''' </summary>
        Public Property ProjectComplexityID_CACHEITEM As CacheItem
        Public Property OfficeID_ServiceLineID_CACHEITEM As CacheItem
        Public Property OfficeID_CACHEITEM As CacheItem
        Public Property WorkflowTypeID_CACHEITEM As CacheItem

#End Region

#Region "Function: IsValid"

        ''' <summary>
        ''' Returns True only when every combo box whose permission is exactly View has a cache item
        ''' that still exists in its data-layer cache and has not expired. Combo boxes with any
        ''' other permission type are skipped, so their items may be Nothing without failing the
        ''' check.
        ''' </summary>
        Public Function IsValid(fields As Fields) As Boolean

            'ProjectComplexityID
            If fields.ProjectComplexityIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
                If ProjectComplexityID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    ' Or, not OrElse, evaluates both sides, so CacheExists is called even for an
                    ' item that has already expired. An item whose ExpiryDateTime equals the
                    ' current time counts as expired: an expiry of 10:00:00 checked at 10:00:00
                    ' fails.
                    If RENNONOR.DataLayer.ProjectComplexity.CacheExists(ProjectComplexityID_CACHEITEM.CacheItemID) = False Or
                       ProjectComplexityID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                        ProjectComplexityID_CACHEITEM = Nothing 'Make sure to reset to nothing to force AutoQuery new data from item source
                        Return False
                    End If
                End If
            End If

            'OfficeID_ServiceLineID
            If fields.OfficeID_ServiceLineIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
                If OfficeID_ServiceLineID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If RENNONOR.DataLayer.ServiceLine.CacheExists(OfficeID_ServiceLineID_CACHEITEM.CacheItemID) = False Or
                       OfficeID_ServiceLineID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                        OfficeID_ServiceLineID_CACHEITEM = Nothing 'Make sure to reset to nothing to force AutoQuery new data from item source
                        Return False
                    End If
                End If
            End If

            'OfficeID
            If fields.OfficeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
                If OfficeID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If RENNONOR.DataLayer.Office_SimpleList.CacheExists(OfficeID_CACHEITEM.CacheItemID) = False Or
                       OfficeID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                        OfficeID_CACHEITEM = Nothing 'Make sure to reset to nothing to force AutoQuery new data from item source
                        Return False
                    End If
                End If
            End If

            'WorkflowTypeID
            If fields.WorkflowTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.View Then
                If WorkflowTypeID_CACHEITEM Is Nothing Then
                    Return False
                Else
                    If RENNONOR.DataLayer.WorkflowType.CacheExists(WorkflowTypeID_CACHEITEM.CacheItemID) = False Or
                       WorkflowTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then

                        WorkflowTypeID_CACHEITEM = Nothing 'Make sure to reset to nothing to force AutoQuery new data from item source
                        Return False
                    End If
                End If
            End If

            Return True
        End Function

#End Region

    End Module
End Namespace
