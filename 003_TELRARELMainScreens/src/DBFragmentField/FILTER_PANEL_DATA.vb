' Validates the filter panel's cached fragment selection, which is required only when the fragment
' combo box has ReadKey permission.
Namespace DBFragmentField.Details
Friend Module FILTER_PANEL_DATA

    Public Property FragmentID_CACHEITEM As Common.DAL.Framework.CacheItem

    Public Function IsValid(ByVal fields As Fields) As Boolean

        ' Under any other permission the check is skipped and IsValid returns True even with no
        ' cached item.
        If fields.FragmentIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadKey Then
            If FragmentID_CACHEITEM Is Nothing Then
                Return False
            Else
                If Not Common.Helpers.RENNONOR.DataLayer.Fragment.CacheExists(FragmentID_CACHEITEM.CacheItemID) Or FragmentID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    FragmentID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If

        Return True

    End Function

End Module
End Namespace
