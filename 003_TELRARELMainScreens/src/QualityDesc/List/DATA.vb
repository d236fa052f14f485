' Tracks whether the module-level cache items for the quality description list grid and its two
' filter combo boxes can still be used. Each IsValid check treats an item as usable only when it
' is set, the data layer still reports its CacheItemID as existing, and its ExpiryDateTime is
' later than now. A failed check clears the stored item, so it stays invalid until a caller
' assigns a new one. The filter check skips any cache whose combo box permission type is not
' Select.
Imports TELRAREL.Common.DAL.Sessions

Namespace QualityDesc.List
Friend Module [Grid_DATA]

#Region " Properties "
    ''' <summary>
    ''' Set by callers outside this module; IsValid resets it to Nothing once the cached data is
    ''' gone or expired.
    ''' </summary>
    Public Property [CacheItem] As Common.DAL.Framework.CacheItem

#End Region

#Region " Functions & Subs "

    Public Function [IsValid]() As Boolean
        If [CacheItem] Is Nothing Then
            Return False
        Else
            Dim [CacheExists] As Boolean = Common.Helpers.RENNONOR.DataLayer.QualityDesc.CacheExists([CacheItem].CacheItemID)
            ' An expiry time exactly equal to the current time already counts as expired.
            Dim [CacheExpired] As Boolean = [CacheItem].ExpiryDateTime <= Date.Now

            ' Not binds before Or, so this reads as missing or expired.
            If Not [CacheExists] Or [CacheExpired] Then
                [CacheItem] = Nothing
                Return False
            Else
                Return True
            End If
        End If
    End Function

#End Region

End Module
''' <summary>
''' Holds module scoped data associated with the filter panels
''' </summary>
Friend Module [FILTER_PANEL_DATA]

#Region " Properties "
    Public Property [TeamRoleID_CACHEITEM] As Common.DAL.Framework.CacheItem
    Public Property [JobTitleGroupID_CACHEITEM] As Common.DAL.Framework.CacheItem

#End Region

#Region " Functions & Subs "

    Public Function [IsValid](fields As Fields) As Boolean
        ' The team role cache is checked first; if it fails, the method returns before the job
        ' title group cache is examined, so that item is not cleared on this call.
        If fields.TeamRoleIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Select Then
            If [TeamRoleID_CACHEITEM] Is Nothing Then
                Return False
            Else
                Dim [CacheExists] As Boolean = Common.Helpers.RENNONOR.DataLayer.TeamRole.CacheExists([TeamRoleID_CACHEITEM].CacheItemID)
                Dim [CacheExpired] As Boolean = [TeamRoleID_CACHEITEM].ExpiryDateTime <= Date.Now

                If Not [CacheExists] Or [CacheExpired] Then
                    [TeamRoleID_CACHEITEM] = Nothing
                    Return False
                End If
            End If
        End If
        If fields.JobTitleGroupIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Select Then
            If [JobTitleGroupID_CACHEITEM] Is Nothing Then
                Return False
            Else
                Dim [CacheExists] As Boolean = Common.Helpers.RENNONOR.DataLayer.JobTitleGroup.CacheExists([JobTitleGroupID_CACHEITEM].CacheItemID)
                Dim [CacheExpired] As Boolean = [JobTitleGroupID_CACHEITEM].ExpiryDateTime <= Date.Now

                If Not [CacheExists] Or [CacheExpired] Then
                    [JobTitleGroupID_CACHEITEM] = Nothing
                    Return False
                End If
            End If
        End If
        ' Reached when every Select-permitted cache passed, or when neither combo box has Select
        ' permission.
        Return True
    End Function

#End Region

End Module
End Namespace
