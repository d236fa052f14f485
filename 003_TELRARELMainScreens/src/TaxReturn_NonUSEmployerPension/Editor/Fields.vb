' Builds every control the Non-US Employer Pension editor shows and hands them out through
' IFields. The constructor creates the header labels, the Save and Close buttons, and three input
' controls, each paired with a caption label, then attaches security settings to them. The
' configuration and all these controls are fixed at construction, so a Fields instance must exist
' before any control property is read. Context properties such as client, tax return and version
' start as Nothing.
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Base

Namespace TaxReturn_NonUSEmployerPension.Editor
Public Class Fields

    Implements IFields

    ''' <summary>
    ''' Read-only, so the configuration given to the constructor cannot be replaced later.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Public Sub New(configuration As Configuration)
        'set configuration
        _cfg = configuration

        'setting of labels
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Non-US Employer Pension"}
        ' The subtitle gets only its font and yellow colour here; no caption is set, so it is
        ' empty until one is assigned.
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        'setting of buttons
        MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' Only Save is flagged as a data action and tied to the "TDO Submissions" security group;
        ' Close gets neither setting.
        MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"


        'setting of generic input fields 
        NonUSEmployerPensionContributionTypeIDComboBox= New ComboBox() With {.Name = "NonUSEmployerPensionContributionTypeIDComboBox", .Height = 23}
        NonUSEmployerPensionContributionTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' Each input control gets both the security group and a Remove design permission type,
        ' while its caption label gets only the group.
        NonUSEmployerPensionContributionTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Remove
        NonUSEmployerPensionContributionTypeIDComboBox_Label = New Label() With {.Caption = "Non-US Employer Pension Type:"}
        NonUSEmployerPensionContributionTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' Notes accept up to 250000 characters over multiple lines, yet the control starts at the
        ' same height of 23 as the combo boxes.
        NonUSEmployerPensionNotesTextBox= New NonMaskedTextBox() With {.Name = "NonUSEmployerPensionNotesTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
        NonUSEmployerPensionNotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        NonUSEmployerPensionNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Remove
        NonUSEmployerPensionNotesTextBox_Label = New Label() With {.Caption = "Non-US Employer Pension Notes:"}
        NonUSEmployerPensionNotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        NonUSEmployerPensionYNAnswerIDComboBox= New ComboBox() With {.Name = "NonUSEmployerPensionYNAnswerIDComboBox", .Height = 23}
        NonUSEmployerPensionYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        NonUSEmployerPensionYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Remove
        NonUSEmployerPensionYNAnswerIDComboBox_Label = New Label() With {.Caption = "Non-US Employer Retirement/Pension?:"}
        NonUSEmployerPensionYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Unlike the other two header labels, this one is not created by the constructor, so it is
    ''' Nothing until assigned.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 4848
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    ''' <summary>
    ''' These context values are nullable so that Nothing can mean "not yet known", apart from a
    ''' real zero or False.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property IsNotValidNationality as Boolean? = nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property VersionNo As Integer? = Nothing
    Public Property NonUSEmployerPensionContributionTypeIDComboBox_Label As Label
    Public Property NonUSEmployerPensionContributionTypeIDComboBox As ComboBox
    Public Property NonUSEmployerPensionNotesTextBox_Label As Label
    Public Property NonUSEmployerPensionNotesTextBox As NonMaskedTextBox
    Public Property NonUSEmployerPensionYNAnswerIDComboBox_Label As Label
    Public Property NonUSEmployerPensionYNAnswerIDComboBox As ComboBox

End Class
End Namespace
