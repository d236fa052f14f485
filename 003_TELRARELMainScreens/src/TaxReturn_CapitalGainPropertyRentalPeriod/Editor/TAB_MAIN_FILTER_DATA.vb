' Validates the cached lookup list behind the main tab's property filter combo box, and clears a
' stale entry so the caller reloads it.
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_CapitalGainPropertyRentalPeriod.Editor

Module TAB_MAIN_FILTER_DATA

#Region "Cache Management"
    Public Property TaxCapitalGainPropertyID_CACHEITEM As CacheItem

    Public Function IsValid(fields As Fields) As Boolean

        'TaxCapitalGainPropertyID/Property CACHE
        If fields.Main_TaxCapitalGainPropertyIDFilterComboBox.ControlPermissions.CurrentPermissionType = PermissionType.IsEditable Then
            If TaxCapitalGainPropertyID_CACHEITEM Is Nothing Then Return False
            ' An expiry at or before now counts as stale.
            If Not RENNONOR.DataLayer.TaxCapitalGainProperty_SimpleList.CacheExists(TaxCapitalGainPropertyID_CACHEITEM.CacheItemID) Or DateTime.Compare(TaxCapitalGainPropertyID_CACHEITEM.ExpiryDateTime, DateTime.Now) <= 0 Then
                TaxCapitalGainPropertyID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function
#End Region

End Module

End Namespace
