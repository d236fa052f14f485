Namespace Security
''' <summary>
''' What ControlPermissions.ApplyPermissionType needs from the control that owns it: the effective
''' permission is pushed to the owner through one of these.
''' </summary>
Public Interface IPermissionOwner
    ''' <summary>Hidden or AccessDenied: the control is not shown.</summary>
    Sub ApplyHidden()
    ''' <summary>Disabled: shown but cannot be used.</summary>
    Sub ApplyDisabled()
    ''' <summary>ReadOnly: the value is shown and can be selected but not changed.</summary>
    Sub ApplyReadOnly()
    ''' <summary>Enabled (or no layer set): full access.</summary>
    Sub ApplyFullAccess()
End Interface
End Namespace
