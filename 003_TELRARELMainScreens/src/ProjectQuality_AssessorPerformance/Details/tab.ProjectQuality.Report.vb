' Checks the completed-by user filter's cached list before reuse, but only when that combo box is
' enabled; a filter in any other permission state always passes.
Imports TELRAREL.Common.DAL
Imports TELRAREL.Common.Helpers.RENNONOR

Namespace ProjectQuality_AssessorPerformance.Details
Module TAB_PROJECTQUALITY_REPORT_FILTER_DATA

    Public Property CompletedByUID_CACHEITEM() As Common.DAL.Framework.CacheItem

    Public Function IsValid(fields As Fields) As Boolean
        If fields.ProjectQuality_Report_CompletedByUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled Then
            If CompletedByUID_CACHEITEM Is Nothing Then Return False
            ' A missing or expired entry clears the stored item, so later checks also fail until a
            ' new item is set.
            If DataLayer.DBUser_SimpleList.CacheExists(CompletedByUID_CACHEITEM.CacheItemID) = False Or CompletedByUID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then CompletedByUID_CACHEITEM = Nothing : Return False
        End If

        Return True
    End Function

End Module
End Namespace
