' Decides whether the cached lookup data behind the client price list's four filter combo boxes
' can still be used. A combo box is checked only when its current permission is Read. Its
' module-level cache item must then be set, still exist in its data-layer cache and not be past
' its expiry time. The first failure clears that item and returns False, so the later combo boxes
' are not examined. The four cache item properties are shared module state, so a cleared item
' stays Nothing until something assigns it again.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace ClientPrice.List
    Friend Module FILTER_PANEL_DATA
        Public Property CalendarYear_CACHEITEM As DAL.Framework.CacheItem

        Public Property ProjectTypeID_CACHEITEM As DAL.Framework.CacheItem

        Public Property TaxContactUID_CACHEITEM As DAL.Framework.CacheItem

        Public Property OfficeID_CACHEITEM As DAL.Framework.CacheItem

        ''' <summary>
        ''' Combo boxes with any permission other than Read are skipped, so their cache items may be
        ''' Nothing without failing the check.
        ''' </summary>
        Function IsValid(fields As Fields) As Boolean
            'Process Period Items 
            With fields.CalendarYearFilterComboBox
                If .ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                    If CalendarYear_CACHEITEM Is Nothing Then Return False

                    ' Or evaluates both sides, so the expiry is read even when the cache entry is
                    ' gone. An expiry equal to the current time already counts as expired.
                    If DataLayer.CalendarYear.CacheExists(CalendarYear_CACHEITEM.CacheItemID) = False Or CalendarYear_CACHEITEM.ExpiryDateTime <= Date.Now Then
                        ' Clearing the reference makes the next call fail at the Nothing check
                        ' without asking the data layer again.
                        CalendarYear_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End With

            'Process Project Type Items 
            With fields.ProjectTypeIDFilterComboBox
                If .ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                    If ProjectTypeID_CACHEITEM Is Nothing Then Return False

                    If DataLayer.ProjectType_SimpleList.CacheExists(ProjectTypeID_CACHEITEM.CacheItemID) = False Or ProjectTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                        ProjectTypeID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End With

            'Process Tax Contact Items 
            With fields.TaxContactUIDFilterComboBox
                If .ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                    If TaxContactUID_CACHEITEM Is Nothing Then Return False

                    If DataLayer.DBUser_TeamRole.CacheExists(TaxContactUID_CACHEITEM.CacheItemID) = False Or TaxContactUID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                        TaxContactUID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End With

            'Process Office Items
            With fields.OfficeIDFilterComboBox
                If .ControlPermissions.CurrentPermissionType = PermissionType.Read Then
                    If OfficeID_CACHEITEM Is Nothing Then Return False

                    If DataLayer.Office_SimpleList.CacheExists(OfficeID_CACHEITEM.CacheItemID) = False Or OfficeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                        OfficeID_CACHEITEM = Nothing
                        Return False
                    End If
                End If
            End With

            ' This is also reached when no combo box has Read permission, without looking at any
            ' cache.
            Return True
        End Function
    End Module
End Namespace
