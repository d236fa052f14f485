Namespace Security
''' <summary>
''' The signed-in user's permission for each security group, filled by the main program at login.
''' A group the user holds no permission for is AccessDenied.
''' </summary>
Public Class SecurityContext
    Private ReadOnly _groups As New Dictionary(Of String, PermissionType)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Replaces the held permissions with the given group to permission map.
    ''' </summary>
    Public Sub Load(groups As IDictionary(Of String, PermissionType))
        _groups.Clear()
        If groups IsNot Nothing Then
            For Each group In groups
                SetPermissionType(group.Key, group.Value)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Sets one group; where a group is given twice the most permissive right is kept.
    ''' </summary>
    Public Sub SetPermissionType(securityGroup As String, permissionType As PermissionType)
        If String.IsNullOrWhiteSpace(securityGroup) Then Exit Sub
        Dim held As PermissionType
        If _groups.TryGetValue(securityGroup.Trim, held) AndAlso held > permissionType Then Exit Sub
        _groups(securityGroup.Trim) = permissionType
    End Sub
    Public Sub Clear()
        _groups.Clear()
    End Sub
    ''' <summary>
    ''' The user's permission for the group; AccessDenied when the user holds none. The second
    ''' argument is passed by most screens and changes nothing in the lookup.
    ''' </summary>
    Public Function GetPermissionType(securityGroup As String, Optional isLogged As Boolean = True) As PermissionType
        Dim held As PermissionType
        If securityGroup IsNot Nothing AndAlso _groups.TryGetValue(securityGroup.Trim, held) AndAlso held <> PermissionType.None Then
            Return held
        End If
        Return PermissionType.AccessDenied
    End Function
End Class
End Namespace
