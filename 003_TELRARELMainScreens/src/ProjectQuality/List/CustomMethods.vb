' After the filters are initialised, puts the team member filter under its own security group,
' applies that group's permission, and reports success.
Imports TELRAREL.Common.Structures

Namespace ProjectQuality.List

  Public Class CustomMethods : Inherits RalnoRo.WinForms.Base.CustomMethods

    Private ReadOnly _cfg As Configuration

    Friend Sub New(ByVal config As Configuration)
      _cfg = config
    End Sub

    Friend Function PostFilterInitialise() As ICustomMethodResult

      With _cfg.Fields

        .QualityTeamMemberUIDFilterComboBox.ControlPermissions.SecurityGroup = "QA To Do Team Member Filter"
        .QualityTeamMemberUIDFilterComboBox.ControlPermissions.ApplyPermissionType()

      End With

      Return New CustomMethodSuccess

    End Function

  End Class

End Namespace
