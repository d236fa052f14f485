Namespace TaxReturn_SIPP.Editor
Public Class Fields
  Implements RalnoRo.WinForms.Interfaces.IFields

  Private ReadOnly _cfg As Configuration

#Region "Designer Fields"

  Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
  Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

  Public Property AppScreenID As Integer? = 4844
  Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
  Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button

  Public Property ClientID As Integer? = Nothing
  Public Property IsNotValidNationality As boolean? = Nothing
  Public Property TaxReturnID As Integer? = Nothing
  Public Property TaxReturnStatusID_IsFinal As boolean? = Nothing
  Public Property VersionNo As Integer? = Nothing

  Public Property SIPPNotesTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property SIPPNotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
  Public Property SIPPYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
  Public Property SIPPYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

#End Region
#Region "Constructors"
  Public Sub New(configuration as Configuration)
    MyBase.New()
    _cfg = configuration

    Me.HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label 
    Me.HeaderPanelTitleLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0!, False, False)
    Me.HeaderPanelTitleLabel.ForeColor = System.Drawing.Color.White
    Me.HeaderPanelTitleLabel.Caption = "SIPP"
    Me.HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label
    Me.HeaderPanelSubTitleLabel.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0!, False, False)
    Me.HeaderPanelSubTitleLabel.ForeColor = System.Drawing.Color.Yellow

    Dim _cancel As RalnoRo.WinForms.Controls.Buttons.Button = New RalnoRo.WinForms.Controls.Buttons.Button
    _cancel.Name = "CancelButton"
    _cancel.Caption = "&Close"
    _cancel.Height = 29
    _cancel.DefaultTabStop = False
    Me.MainCancelButton = _cancel

    Dim _save As RalnoRo.WinForms.Controls.Buttons.Button = New RalnoRo.WinForms.Controls.Buttons.Button 
    _save.IsDataAction = True
    _save.Caption = "&Save"
    _save.Height = 29
    _save.DefaultTabStop = False
    Me.MainSaveButton = _save
    Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
    Dim _SIPPNotesTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox 
    _SIPPNotesTextBox.Name = "SIPPNotesTextBox"
    _SIPPNotesTextBox.MaxLength = 250000
    _SIPPNotesTextBox.IsMultiLine = True
    _SIPPNotesTextBox.Height = 23
    Me.SIPPNotesTextBox = _SIPPNotesTextBox
    Me.SIPPNotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    Me.SIPPNotesTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
    Me.SIPPNotesTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label
    Me.SIPPNotesTextBox_Label.Caption = "SIPP Notes:"
    Me.SIPPNotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    Dim _SIPPYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox()
    _SIPPYNAnswerIDComboBox.Name = "SIPPYNAnswerIDComboBox"
    _SIPPYNAnswerIDComboBox.Height = 23
    Me.SIPPYNAnswerIDComboBox = _SIPPYNAnswerIDComboBox
    Me.SIPPYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    Me.SIPPYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadWrite
    Me.SIPPYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label
    Me.SIPPYNAnswerIDComboBox_Label.Caption = "Self-Invested Pension Plan (SIPP)?:"
    Me.SIPPYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
End Sub
#End Region
End Class
End Namespace
