' Builds and holds the editor's controls and the record state that DataBinder fills and Main_Save
' reads. The constructor creates the header labels, the save and close buttons, and a labelled
' combo box for each yes/no question. It places the save button, both combo boxes and their labels
' in one security group, and leaves the close button outside it.
Imports RalnoRo.WinForms
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Buttons

Namespace TaxReturn_NonUSTrust.Editor

    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Fixed per instance and never changed in this class.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4876

        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        ''' <summary>
        ''' These hold record values rather than controls. Each stays Nothing until RefreshControls
        ''' resets or loads it, and TaxReturnID decides whether DataBinder loads an existing record.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        Public Property NonUSTrustQuestionnaireYNAnswerIDComboBox_Label As Label
        Public Property NonUSTrustQuestionnaireYNAnswerIDComboBox As ComboBox
        Public Property NonUSTrustYNAnswerIDComboBox_Label As Label
        Public Property NonUSTrustYNAnswerIDComboBox As ComboBox

        ''' <summary>
        ''' Only creates and configures controls; nothing is bound or loaded until DataBinder runs.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            MyBase.New()
            _cfg = configuration

            HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Non-US Trusts"}
            HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

            ' No security group is set on the close button, unlike the save button, which is also
            ' flagged as a data action.
            MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Each combo gets Edit as its design permission type on top of the security group,
            ' while its label gets only the group.
            NonUSTrustQuestionnaireYNAnswerIDComboBox = New ComboBox() With {.Name = "NonUSTrustQuestionnaireYNAnswerIDComboBox", .Height = 23}
            NonUSTrustQuestionnaireYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NonUSTrustQuestionnaireYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            NonUSTrustQuestionnaireYNAnswerIDComboBox_Label = New Label() With {.Caption = "Trust Questionnaire Completed?:"}
            NonUSTrustQuestionnaireYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            NonUSTrustYNAnswerIDComboBox = New ComboBox() With {.Name = "NonUSTrustYNAnswerIDComboBox", .Height = 23}
            NonUSTrustYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NonUSTrustYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            NonUSTrustYNAnswerIDComboBox_Label = New Label() With {.Caption = "Non-US Trust Owner or Beneficiary?:"}
            NonUSTrustYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        End Sub
    End Class

End Namespace
