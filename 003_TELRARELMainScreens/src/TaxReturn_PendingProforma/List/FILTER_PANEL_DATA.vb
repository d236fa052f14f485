' Holds the cached lookup handles behind the four filter combo boxes of the pending proforma list,
' and decides whether they can still be reused. IsValid checks a combo only when its current
' permission is Write. A missing handle fails the check. A handle whose cache entry is gone, or
' whose expiry has passed, is cleared first and then fails. The first failure returns False at
' once, so later combos go unchecked and keep their handles.
Imports TELRAREL.Common.Helpers.RENNONOR.DataLayer
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_PendingProforma.List
Module FILTER_PANEL_DATA

    ''' <summary>
    ''' Shared module state, one handle per combo; this module only reads the handles and clears
    ''' stale ones.
    ''' </summary>
    Public Property TaxYear_CACHEITEM As CacheItem

    Public Property OfficeID_CACHEITEM As CacheItem

    Public Property ClientStatusID_CACHEITEM As CacheItem

    Public Property TaxContactUID_CACHEITEM As CacheItem

    Public Function IsValid(fields As Fields) As Boolean

        ' A combo without Write permission is skipped, so its handle may be Nothing without
        ' failing the check.
        If fields.TaxYearFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write Then
            If TaxYear_CACHEITEM Is Nothing Then Return False
            ' Uses Or rather than OrElse, so the expiry is read even when the cache is missing. An
            ' expiry exactly equal to now counts as expired.
            If Not Common.Helpers.RENNONOR.DataLayer.CalendarYear.CacheExists(TaxYear_CACHEITEM.CacheItemID) _
                Or TaxYear_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                TaxYear_CACHEITEM = Nothing
                Return False
            End If
        End If


        If fields.OfficeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write Then
            If OfficeID_CACHEITEM Is Nothing Then Return False
            If Not RENNONOR.DataLayer.Office_SimpleList.CacheExists(OfficeID_CACHEITEM.CacheItemID) _
            Or OfficeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                OfficeID_CACHEITEM = Nothing
                Return False
            End If
        End If


        If fields.ClientStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write Then
            If ClientStatusID_CACHEITEM Is Nothing Then Return False
            If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ClientStatus.CacheExists(ClientStatusID_CACHEITEM.CacheItemID) _
            Or ClientStatusID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ClientStatusID_CACHEITEM = Nothing
                Return False
            End If
        End If


        If fields.TaxContactUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Write Then
            If TaxContactUID_CACHEITEM Is Nothing Then Return False
            If Not RENNONOR.DataLayer.DBUser_TeamRole.CacheExists(TaxContactUID_CACHEITEM.CacheItemID) _
            Or TaxContactUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                TaxContactUID_CACHEITEM = Nothing
                Return False
            End If
        End If


        Return True

    End Function

End Module
End Namespace
