Namespace Security
''' <summary>
''' The permission layers of one control; ControlPermissions implements it.
''' </summary>
Public Interface IControlPermissions
    Property SecurityGroup As String
    Property DesignPermissionType As PermissionType
    ''' <summary>
    ''' In ControlPermissions, setting this alone does not reach the control; ApplyPermissionType
    ''' must run again.
    ''' </summary>
    Property StatePermissionType As PermissionType
    Property ModalPermissionType As PermissionType
    Property DependencyPermissionType As PermissionType
    Property RuntimePermissionType As PermissionType
    ReadOnly Property CurrentPermissionType As PermissionType
    ReadOnly Property IsModal As Boolean
    Sub ApplyPermissionType()
    ''' <summary>
    ''' Afterwards an unset State counts as Enabled, so Runtime and Design no longer speak for the
    ''' control.
    ''' </summary>
    Sub ResetState()
End Interface
End Namespace
