' Tracks the cache entries behind the tax-return list's filter combo boxes, with one module-level
' property per filter. IsValid decides whether all of them can still be used. It walks the six
' filters in a fixed order and only checks a combo whose current permission is Show. That combo's
' cache item must be set, still present in its matching data-layer cache, and not yet expired. As
' module state, these properties are shared by every caller in the process.
Imports TELRAREL.Common

Namespace TaxReturn.List
Module FILTER_PANEL_DATA

#Region "FILTER PANEL CACHE ITEM(s)"

    ''' <summary>
    ''' Each property holds the cache entry last used for one filter combo; Nothing means no usable
    ''' entry and makes IsValid fail if that combo is shown.
    ''' </summary>
    Public Property FilterTaxReturnStatusID_CACHEITEM() As DAL.Framework.CacheItem

    Public Property TaxYear_CACHEITEM() As DAL.Framework.CacheItem

    Public Property TaxReturnTypeID_CACHEITEM() As DAL.Framework.CacheItem

    Public Property OfficeID_CACHEITEM() As DAL.Framework.CacheItem

    Public Property FrontLoaderUID_CACHEITEM() As DAL.Framework.CacheItem

    Public Property SalesPersonUID_CACHEITEM() As DAL.Framework.CacheItem

    ''' <summary>
    ''' Stops at the first shown filter that fails, so filters later in the order are not checked or
    ''' cleared on that call. A filter whose combo is hidden or has another permission type is
    ''' skipped entirely, so its property may be Nothing without affecting the result.
    ''' </summary>
    Public Function IsValid(ByVal fields As FIELDS) As Boolean

        ' Check FilterTaxReturnStatusID
        If CType(fields.FilterTaxReturnStatusIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Show Then
            ' A missing cache item counts as invalid only for a shown filter.
            If FilterTaxReturnStatusID_CACHEITEM Is Nothing Then Return False
            ' Or evaluates both sides, so the expiry is read even when the cache is gone. An item
            ' expiring exactly now counts as expired. Both statements after the colon belong to
            ' the Then clause, so the stale item is cleared before returning. A repeat call then
            ' fails at the Nothing check.
            If Not Common.Helpers.RENNONOR.DataLayer.TaxReturnStatus.CacheExists(FilterTaxReturnStatusID_CACHEITEM.CacheItemID) Or FilterTaxReturnStatusID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then FilterTaxReturnStatusID_CACHEITEM = Nothing : Return False
        End If

        ' Check TaxYear
        If CType(fields.TaxYearFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Show Then
            If TaxYear_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.RENNONOR.DataLayer.CalendarYear.CacheExists(TaxYear_CACHEITEM.CacheItemID) Or TaxYear_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then TaxYear_CACHEITEM = Nothing : Return False
        End If

        ' Check TaxReturnTypeID
        If CType(fields.TaxReturnTypeIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Show Then
            If TaxReturnTypeID_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.RENNONOR.DataLayer.TaxReturnType.CacheExists(TaxReturnTypeID_CACHEITEM.CacheItemID) Or TaxReturnTypeID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then TaxReturnTypeID_CACHEITEM = Nothing : Return False
        End If

        ' Check OfficeID
        If CType(fields.OfficeIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Show Then
            If OfficeID_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.RENNONOR.DataLayer.Office_SimpleList.CacheExists(OfficeID_CACHEITEM.CacheItemID) Or OfficeID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then OfficeID_CACHEITEM = Nothing : Return False
        End If

        ' Check FrontLoaderUID
        If CType(fields.FrontLoaderUIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Show Then
            If FrontLoaderUID_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.RENNONOR.DataLayer.DBUser_SimpleList.CacheExists(FrontLoaderUID_CACHEITEM.CacheItemID) Or FrontLoaderUID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then FrontLoaderUID_CACHEITEM = Nothing : Return False
        End If

        ' Check SalesPersonUID
        If CType(fields.SalesPersonUIDFilterComboBox, RalnoRo.WinForms.Controls.Base.BaseControl).ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Show Then
            If SalesPersonUID_CACHEITEM Is Nothing Then Return False
            If Not Common.Helpers.RENNONOR.DataLayer.DBUser_TeamRole.CacheExists(SalesPersonUID_CACHEITEM.CacheItemID) Or SalesPersonUID_CACHEITEM.ExpiryDateTime <= System.DateTime.Now Then SalesPersonUID_CACHEITEM = Nothing : Return False
        End If

        ' Reached only when every shown filter has a live, unexpired cache item, or when no filter
        ' combo is shown at all.
        Return True

    End Function

#End Region

End Module
End Namespace
