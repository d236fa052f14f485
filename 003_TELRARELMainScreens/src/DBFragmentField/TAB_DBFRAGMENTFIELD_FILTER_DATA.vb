' Validates the cached screen-control filter selection, which is required only when its combo box
' holds ReadKey permission; under other permissions IsValid always returns True.
Namespace DBFragmentField.Details
Friend Module TAB_DBFRAGMENTFIELD_FILTER_DATA

    Public Property ScreenControlID_CACHEITEM As Common.DAL.Framework.CacheItem

    Public Function IsValid(ByVal fields As Fields) As Boolean

        If fields.DBFragmentField_ScreenControlIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadKey Then
            If ScreenControlID_CACHEITEM Is Nothing Then
                Return False
            Else
                ' A stale item is cleared, so the next call fails at the Nothing check until a
                ' fresh item is stored.
                If Not Common.Helpers.RENNONOR.DataLayer.DBScreenControl.CacheExists(ScreenControlID_CACHEITEM.CacheItemID) Or ScreenControlID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ScreenControlID_CACHEITEM = Nothing
                    Return False
                End If
            End If
        End If

        Return True

    End Function

End Module
End Namespace
