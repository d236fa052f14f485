Namespace TaxReturn_LifeInsurance.Editor

Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    Sub New(ByVal configuration As Configuration)

      _cfg = configuration

      HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                                  .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
                                    .ForeColor = Color.White,
                                   .Caption = "Life Insurance"}

      HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
                                       .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
                                      .ForeColor = Color.Yellow}


      MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {
                                    .Name = "CancelButton",
                            .Caption = "&Close",
                                 .Height = 29,
                         .DefaultTabStop = False}


      MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True,
                                   .Caption = "&Save",
                            .Height = 29,
                         .DefaultTabStop = False}

      MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      LifeInsuranceNotesTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "LifeInsuranceNotesTextBox",
                                                      .MaxLength = 250000,
                                                 .IsMultiLine = True,
                                                 .Height = 23}

      LifeInsuranceNotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      LifeInsuranceNotesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoesNotInterfere

      LifeInsuranceNotesTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                                            .Caption = "Life Insurance Notes:"}

      LifeInsuranceNotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      LifeInsuranceTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "LifeInsuranceTypeIDComboBox",
                                                       .Height = 23}

      LifeInsuranceTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      LifeInsuranceTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoesNotInterfere

      LifeInsuranceTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                                              .Caption = "Life Insurance Type:"}

      LifeInsuranceTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      LifeInsuranceYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "LifeInsuranceYNAnswerIDComboBox",
                                                          .Height = 23}

      LifeInsuranceYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      LifeInsuranceYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DoesNotInterfere

      LifeInsuranceYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {
                                                 .Caption = "Life Insurance?:"}

      LifeInsuranceYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    Public Property AppScreenID As Integer? = 4845
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

    Public Property ClientID As Integer?
    Public Property IsNotValidNationality As Boolean?
    Public Property TaxReturnID As Integer?
    Public Property TaxReturnStatusID_IsFinal As Boolean?
    Public Property VersionNo As Integer?

    Public Property LifeInsuranceNotesTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property LifeInsuranceNotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

    Public Property LifeInsuranceTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property LifeInsuranceTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

    Public Property LifeInsuranceYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property LifeInsuranceYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

  End Class

End Namespace
