Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Settings
Imports Xunit

Namespace Framework
    ''' <summary>
    ''' The constructor replaces WFSV.CurrentUser for each test, and Dispose clears it again, so the
    ''' seeded groups do not carry over into other classes.
    ''' </summary>
    Public Class SecurityTests
        Implements IDisposable

        ''' <summary>Records what ApplyPermissionType pushed to its control.</summary>
        Private Class Owner : Implements IPermissionOwner
            ''' <summary>
            ''' Holds the name of the last Apply method called, so a test can tell which one
            ''' ApplyPermissionType chose.
            ''' </summary>
            Public Applied As String
            Public Sub ApplyHidden() Implements IPermissionOwner.ApplyHidden
                Applied = "Hidden"
            End Sub
            Public Sub ApplyDisabled() Implements IPermissionOwner.ApplyDisabled
                Applied = "Disabled"
            End Sub
            Public Sub ApplyReadOnly() Implements IPermissionOwner.ApplyReadOnly
                Applied = "ReadOnly"
            End Sub
            Public Sub ApplyFullAccess() Implements IPermissionOwner.ApplyFullAccess
                Applied = "FullAccess"
            End Sub
        End Class

        Public Sub New()
            WFSV.CurrentUser = New CurrentUser
            ' Only Fees and Admin are granted. Every other group name has no entry and comes back
            ' as AccessDenied.
            WFSV.CurrentUser.SecurityContext.SetPermissionType("Fees", PermissionType.ReadOnly)
            WFSV.CurrentUser.SecurityContext.SetPermissionType("Admin", PermissionType.Enabled)
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            WFSV.CurrentUser = Nothing
        End Sub

        <Fact>
        Public Sub MostRestrictiveLayerWins()
            Dim owner As New Owner
            ' Edit, Disabled and ReadOnly combine to Disabled, which shows that Disabled ranks as
            ' more restrictive than ReadOnly.
            Dim p As New ControlPermissions(owner) With {.DesignPermissionType = PermissionType.Edit, .ModalPermissionType = PermissionType.Disabled, .StatePermissionType = PermissionType.ReadOnly}
            p.ApplyPermissionType()
            Assert.Equal(PermissionType.Disabled, p.CurrentPermissionType)
            Assert.Equal("Disabled", owner.Applied)

            ' Once the modal and state layers are reset, only the Edit design remains, and it is
            ' applied as FullAccess.
            p.ResetModalPermissionType()
            p.ResetState()
            p.ApplyPermissionType()
            Assert.Equal("FullAccess", owner.Applied)
        End Sub

        <Fact>
        Public Sub DesignHiddenDoesNotHide()
            Dim owner As New Owner
            ' A Hidden design is a baseline that later layers lift, so it alone still gives
            ' FullAccess. Only a Hidden state actually hides the control.
            Dim p As New ControlPermissions(owner) With {.DesignPermissionType = PermissionType.Hidden}
            p.ApplyPermissionType()
            Assert.Equal("FullAccess", owner.Applied)
            p.StatePermissionType = PermissionType.Hidden
            p.ApplyPermissionType()
            Assert.Equal("Hidden", owner.Applied)
            ' An Enabled modal layer does not lift a ReadOnly design.
            p = New ControlPermissions(owner) With {.DesignPermissionType = PermissionType.ReadOnly, .ModalPermissionType = PermissionType.Enabled}
            p.ApplyPermissionType()
            Assert.Equal("ReadOnly", owner.Applied)
        End Sub

        <Fact>
        Public Sub UsersGroupRightIsALayer()
            Dim owner As New Owner
            ' The Fees group is ReadOnly, so it caps the Editable design to ReadOnly.
            Dim p As New ControlPermissions(owner) With {.DesignPermissionType = PermissionType.Editable, .SecurityGroup = "Fees"}
            p.ApplyPermissionType()
            Assert.Equal("ReadOnly", owner.Applied)

            ' A group the user was never given yields AccessDenied, which is pushed to the control
            ' through ApplyHidden.
            p.SecurityGroup = "Not Granted"
            p.ApplyPermissionType()
            Assert.Equal(PermissionType.AccessDenied, p.CurrentPermissionType)
            Assert.Equal("Hidden", owner.Applied)
        End Sub

        <Fact>
        Public Sub DeniedGroupGivesAccessDenied()
            Dim context = WFSV.CurrentUser.SecurityContext
            ' "admin" finds the group set as "Admin", so group names match regardless of case.
            Assert.Equal(PermissionType.Enabled, context.GetPermissionType("admin", False))
            Assert.Equal(PermissionType.AccessDenied, context.GetPermissionType("TDO Submissions"))
            ' Setting Deny explicitly reads back as AccessDenied, the same as a group that was
            ' never set.
            context.SetPermissionType("TDO Submissions", PermissionType.Deny)
            Assert.Equal(PermissionType.AccessDenied, context.GetPermissionType("TDO Submissions", False))
        End Sub
    End Class
End Namespace
