' Runs once the project list inquiry's filters are set up: it puts the assigned-to filter under a
' security group and, for users without full permission there, presets that filter to the current
' user.
Option Infer Off
Option Explicit On
Option Strict On

Imports TELRAREL.Common.Structures
Imports TELRAREL.Main.Screens.Project.List
Imports RalnoRo.WinForms.Settings

Namespace Project.List
    Public Class CustomMethods
        Inherits RalnoRo.WinForms.Base.CustomMethods

        Private ReadOnly _cfg As Configuration

        Friend Sub New(config As Configuration)
            _cfg = config
        End Sub

        ''' <summary>
        ''' Code that will run when the inquiry is initialising after the filters have been initialised.
        ''' </summary>
        ''' <returns>ICustomMethodResult</returns>
        Friend Function PostFilterInitialise() As ICustomMethodResult
            With _cfg.Fields
                ' The group is set before ApplyPermissionType so the permission is worked out
                ' against this group.
                .AssignedToUIDFilterComboBox.ControlPermissions.SecurityGroup = "Project File Holder Filter"
                .AssignedToUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
                ' Any permission level other than Full sets the filter to the current user's ID.
                If Not .AssignedToUIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Full Then
                    .AssignedToUIDFilterComboBox.SelectedValue = WFSV.CurrentUser.UserID
                End If
            End With
            Return New CustomMethodSuccess
        End Function

    End Class
End Namespace
