' Builds the header labels, the close button and four labelled text boxes for an editor screen
' showing one tax return export log entry, and exposes the header labels through the IFields
' contract. All the controls are created once, in the constructor, so every property is ready as
' soon as an instance exists. Each data text box is paired with a caption label, and both carry
' the same security group string. The identifier properties start empty, except AppScreenID.
Namespace CCHTaxReturnExportLog.Editor
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields
    ''' <summary>
    ''' Configuration handed to the constructor; it is read-only, so it stays the same for the life
    ''' of the instance.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Starts at 5508 while the other ID properties start as Nothing; it can still be reassigned.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5508
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    ''' <summary>
    ''' ClientName, TaxReturnExportLogID and TrafficLightID all start as Nothing, and nothing in
    ''' this class assigns them, so any reader must allow for empty values.
    ''' </summary>
    Public Property ClientName As String = Nothing
    Public Property TaxReturnExportLogID As Integer? = Nothing
    Public Property TrafficLightID As Integer? = Nothing
    Public Property CCHExportStatusNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property CCHExportStatusNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property CCHReturnIDTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property CCHReturnIDTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ErrorMessageTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ErrorMessageTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property WarningMessageTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property WarningMessageTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "CCH Tax Return Export"
            }
        ' Unlike the title, the subtitle is given no Caption here, only a size 12 font and yellow
        ' text.
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
            .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
            .ForeColor = System.Drawing.Color.Yellow
            }
        ' The close button is created with DefaultTabStop off and a fixed height of 29, taller
        ' than the 23 used for the text boxes.
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
            .Name = "CancelButton",
            .Caption = "&Close",
            .Height = 29,
            .DefaultTabStop = False
            }

            ' Every text box below follows the same pattern: create it with a Name matching its
            ' property, set the security group, set the design permission type, then create its
            ' label and give it the same group.
            CCHExportStatusNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "CCHExportStatusNameTextBox",
                .Height = 23
            }
            CCHExportStatusNameTextBox.ControlPermissions.SecurityGroup = "CCH Tax Return Export Log"
            ' Only the text boxes get the Invisible design permission type; their labels get the
            ' security group alone.
            CCHExportStatusNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            CCHExportStatusNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Export Status:"
            }
            CCHExportStatusNameTextBox_Label.ControlPermissions.SecurityGroup = "CCH Tax Return Export Log"

            CCHReturnIDTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "CCHReturnIDTextBox",
                .Height = 23
            }
            CCHReturnIDTextBox.ControlPermissions.SecurityGroup = "CCH Tax Return Export Log"
            CCHReturnIDTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            CCHReturnIDTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "CCH Return ID:"
            }
            CCHReturnIDTextBox_Label.ControlPermissions.SecurityGroup = "CCH Tax Return Export Log"

            ' The error and warning boxes are multi-line but keep the same 23 height as the
            ' single-line boxes above.
            ErrorMessageTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "ErrorMessageTextBox",
                .IsMultiLine = True,
                .Height = 23
            }
            ErrorMessageTextBox.ControlPermissions.SecurityGroup = "CCH Tax Return Export Log"
            ErrorMessageTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            ErrorMessageTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Error Message:"
            }
            ErrorMessageTextBox_Label.ControlPermissions.SecurityGroup = "CCH Tax Return Export Log"

            WarningMessageTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {
                .Name = "WarningMessageTextBox",
                .IsMultiLine = True,
                .Height = 23
            }
            WarningMessageTextBox.ControlPermissions.SecurityGroup = "CCH Tax Return Export Log"
            WarningMessageTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
            WarningMessageTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                .Caption = "Warning Message:"
            }
            WarningMessageTextBox_Label.ControlPermissions.SecurityGroup = "CCH Tax Return Export Log"

    End Sub

End Class
End Namespace
