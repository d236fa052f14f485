' Keeps module-level cache handles for the four lookup lists that feed the price list's filter
' combo boxes, and decides whether those handles can still be reused. IsValid looks only at
' filters whose combo box has Visible permission. Each such filter must have a handle that the
' matching data-layer cache still holds and whose expiry lies in the future. A stale handle is set
' to Nothing before False is returned, so after a False result the cleared handles are the ones
' that need reloading. Hidden filters never block validity, even when they have no handle.
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base
Imports TELRAREL.Common.DAL.Framework

Namespace ProjectPrice.List
    Module FILTER_PANEL_DATA
        Public Property CalendarYear_CACHEITEM() As CacheItem
        Public Property ProjectTypeID_CACHEITEM() As CacheItem
        Public Property ProjectComplexityID_CACHEITEM() As CacheItem
        Public Property CurrencyID_CACHEITEM() As CacheItem

        ''' <summary>
        ''' The checks run in a fixed order and stop at the first failure, so handles after a
        ''' failing one are left untouched.
        ''' </summary>
        Public Function IsValid(ByVal fields As Fields) As Boolean
            If CType(fields.CalendarYearFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If CalendarYear_CACHEITEM Is Nothing Then Return False
                If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.CalendarYear.CacheExists(CalendarYear_CACHEITEM.CacheItemID) _
                Or CalendarYear_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    CalendarYear_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If CType(fields.ProjectTypeIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If ProjectTypeID_CACHEITEM Is Nothing Then Return False
                If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectType_SimpleList.CacheExists(ProjectTypeID_CACHEITEM.CacheItemID) _
                Or ProjectTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProjectTypeID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If CType(fields.ProjectComplexityIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If ProjectComplexityID_CACHEITEM Is Nothing Then Return False
                If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.ProjectComplexity.CacheExists(ProjectComplexityID_CACHEITEM.CacheItemID) _
                Or ProjectComplexityID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    ProjectComplexityID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            If CType(fields.CurrencyIDFilterComboBox, BaseControl).ControlPermissions.CurrentPermissionType = PermissionType.Visible Then
                If CurrencyID_CACHEITEM Is Nothing Then Return False
                If Not TELRAREL.Common.Helpers.RENNONOR.DataLayer.Currency.CacheExists(CurrencyID_CACHEITEM.CacheItemID) _
                Or CurrencyID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                    CurrencyID_CACHEITEM = Nothing
                    Return False
                End If
            End If

            Return True
        End Function
    End Module
End Namespace
