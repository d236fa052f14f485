Imports RalnoRo.WinForms.Interfaces

Namespace DBUserRoleSecurity.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _DBUserRoleSecurityID As Integer? = Nothing
    ''' <summary>
    ''' Nothing opens the editor for a new role permission; a value opens that one.
    ''' </summary>
    Public Property DBUserRoleSecurityID As Integer?
        Get
            Return _DBUserRoleSecurityID
        End Get
        Set(value As Integer?)
            _DBUserRoleSecurityID = value
            If value.HasValue Then HasSpawnCallValue = True
        End Set
    End Property

    ''' <summary>
    ''' The list row of a role and security group pair that has no permission row yet; its role,
    ''' group and names fill the new permission.
    ''' </summary>
    Public Property DataRow As DataRow

End Class
End Namespace
