Imports Telerik.WinControls.UI
Imports RalnoRo.WinForms.Base
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.FormHelpers.Base
Imports RalnoRo.WinForms.Modules
Imports TELRAREL.Common
Imports TELRAREL.Common.Structures

Namespace Project_Fileholder.List
Public Class CustomMethods
    Inherits RalnoRo.WinForms.Base.CustomMethods

    ''' <summary>
    ''' The configuration is kept so PostFilterInitialise can reach the filter fields.
    ''' </summary>
    Friend Sub New(config As Configuration)
        _cfg = config
    End Sub

    Private ReadOnly _cfg As Configuration

    Friend Function PostFilterInitialise() As TELRAREL.Common.Structures.ICustomMethodResult
        '*********************************************************
        'THIS METHOD IS EXECUTED AT THE END OF THE FILTER PANEL INITIALISE
        '*********************************************************
        With _cfg.Fields

            '*** EXAMPLE CODE FOR GROUP LEVEL SECURITY ***
            .AssignedToUIDFilterComboBox.ControlPermissions.SecurityGroup = "Project File Holder Filter"
            ' Apply only after SecurityGroup is set, so the drop-down gets the permissions of the
            ' group named above.
            .AssignedToUIDFilterComboBox.ControlPermissions.ApplyPermissionType()
            '*** WHERE AssignedToUIDFilterComboBox.ControlPermissions.SecurityGroup = LINE.GROUP AS SPECIFIED IN APPLICATION SETTINGS ***

        End With

        ' This method always reports success; nothing here returns a failure result.
        Return New CustomMethodSuccess
    End Function


End Class
End Namespace
