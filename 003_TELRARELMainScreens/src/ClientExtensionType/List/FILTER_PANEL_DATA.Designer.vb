Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Controls.Base
Namespace ClientExtensionType.List
Module FILTER_PANEL_DATA
    'Properties
    Public Property TaxYear_CACHEITEM As CacheItem
    Public Property TaxAuthorityID_CACHEITEM As CacheItem
    Public Property ExtensionTypeID_CACHEITEM As CacheItem
    Public Property TaxContactUID_CACHEITEM As CacheItem
    Public Property AdminUID_CACHEITEM As CacheItem
    Public Property ExtensionStatusID_CACHEITEM As CacheItem

    'Procedures
    Public Function IsValid(fields As Fields) As Boolean

        If fields.TaxYearFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
            If TaxYear_CACHEITEM Is Nothing Then Return False
            If Not Helpers.RENNONOR.DataLayer.CalendarYear.CacheExists(TaxYear_CACHEITEM.CacheItemID) Or Date.Compare(TaxYear_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                TaxYear_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.TaxAuthorityIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
            If TaxAuthorityID_CACHEITEM Is Nothing Then Return False
            If Not Helpers.RENNONOR.DataLayer.TaxAuthority.CacheExists(TaxAuthorityID_CACHEITEM.CacheItemID) Or Date.Compare(TaxAuthorityID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                TaxAuthorityID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ExtensionTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
            If ExtensionTypeID_CACHEITEM Is Nothing Then Return False
            If Not Helpers.RENNONOR.DataLayer.ExtensionType.CacheExists(ExtensionTypeID_CACHEITEM.CacheItemID) Or Date.Compare(ExtensionTypeID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                ExtensionTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.TaxContactUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
            If TaxContactUID_CACHEITEM Is Nothing Then Return False
            If Not Helpers.RENNONOR.DataLayer.DBUser_TeamRole.CacheExists(TaxContactUID_CACHEITEM.CacheItemID) Or Date.Compare(TaxContactUID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                TaxContactUID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.AdminUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
            If AdminUID_CACHEITEM Is Nothing Then Return False
            If Not Helpers.RENNONOR.DataLayer.DBUser_TeamRole.CacheExists(AdminUID_CACHEITEM.CacheItemID) Or Date.Compare(AdminUID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                AdminUID_CACHEITEM = Nothing
                Return False
            End If
        End If

        If fields.ExtensionStatusIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Read Then
            If ExtensionStatusID_CACHEITEM Is Nothing Then Return False
            If Not Helpers.RENNONOR.DataLayer.ExtensionStatus.CacheExists(ExtensionStatusID_CACHEITEM.CacheItemID) Or Date.Compare(ExtensionStatusID_CACHEITEM.ExpiryDateTime, Date.Now) <= 0 Then
                ExtensionStatusID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module
End Namespace
