Imports RalnoRo.WinForms.Security
Namespace Layout.Tabs
''' <summary>
''' A page of a TabStrip. Its permission hides the page (Hidden, AccessDenied) or disables its
''' content (Disabled).
''' </summary>
Public Class Tab : Implements IPermissionOwner
    ''' <summary>The key used by the TabStrip's methods.</summary>
    Public Property Name As String
    Public Property Caption As String
    Public ReadOnly Property ControlPermissions As ControlPermissions
    ''' <summary>The strip that shows this tab; set when the strip is built.</summary>
    Friend Property TabStrip As TabStrip

    Public Sub New()
        ControlPermissions = New ControlPermissions(Me)
    End Sub

#Region "Permissions"
    Public Sub ApplyHidden() Implements IPermissionOwner.ApplyHidden
        TabStrip?.SetTabState(Me, isVisible:=False, isEnabled:=False)
    End Sub
    Public Sub ApplyDisabled() Implements IPermissionOwner.ApplyDisabled
        TabStrip?.SetTabState(Me, isVisible:=True, isEnabled:=False)
    End Sub
    Public Sub ApplyReadOnly() Implements IPermissionOwner.ApplyReadOnly
        ' The page's own controls carry their read-only permissions.
        ApplyFullAccess()
    End Sub
    Public Sub ApplyFullAccess() Implements IPermissionOwner.ApplyFullAccess
        TabStrip?.SetTabState(Me, isVisible:=True, isEnabled:=True)
    End Sub
#End Region
End Class
End Namespace
