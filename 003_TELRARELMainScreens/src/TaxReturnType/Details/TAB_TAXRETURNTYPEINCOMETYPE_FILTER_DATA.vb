' Checks the cached tax return type list behind the income type tab's filter combo box, but only
' while that combo box's permission is Enabled; with any other permission, IsValid returns True
' without looking at the cache.
Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturnType.Details
Friend Module TAB_TAXRETURNTYPEINCOMETYPE_FILTER_DATA
    Public Property TaxReturnTypeID_CACHEITEM As CacheItem

    Public Function IsValid(fields As Fields) As Boolean
        If fields.TaxReturnTypeIncomeType_TaxReturnTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            If TaxReturnTypeID_CACHEITEM Is Nothing Then
                Return False
            End If
            If Not Common.Helpers.RENNONOR.DataLayer.TaxReturnType.CacheExists(TaxReturnTypeID_CACHEITEM.CacheItemID) Or _
                   TaxReturnTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
                ' Clearing the stale item makes later calls fail at the Nothing check until a new
                ' item is assigned.
                TaxReturnTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        Return True
    End Function

End Module
End Namespace
