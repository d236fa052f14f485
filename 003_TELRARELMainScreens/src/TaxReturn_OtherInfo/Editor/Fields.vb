' Builds the controls of the Other Info editor and exposes them, with a set of nullable record
' keys, as properties for the screen that hosts them. The constructor creates the header labels,
' the Save and Close buttons, and each input control with its caption label. Every control except
' the header labels is placed in one security group. The header labels are reached through the
' interface, while the buttons, inputs and keys are public members that the screen reads and
' assigns after construction.
Option Strict On

Imports RalnoRo
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Descriptors
Imports RalnoRo.WinForms.Globals

Namespace TaxReturn_OtherInfo.Editor

Public Class Fields

  Implements IFields

  ''' <summary>
  ''' Taken from the constructor argument and read-only, so it cannot be replaced after
  ''' construction.
  ''' </summary>
  Private ReadOnly _cfg As Configuration

  Public Sub New(configuration As Configuration)
    _cfg = configuration

    ' Omitted font arguments take the helper's defaults. Only the title gets a fixed caption; the
    ' subtitle is given none here.
    Me.HeaderPanelTitleLabel = New WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(14, , ), .ForeColor = Color.White, .Caption = "Other Info"}
    Me.HeaderPanelSubTitleLabel = New WinForms.Controls.Labels.Label With {.Font = StyleHelper.GetFont(12, , ), .ForeColor = Color.Yellow}

    Me.MainCancelButton = New WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Height = 29, .Caption = "&Close", .DefaultTabStop = False}
    ' Marked as a data action and, like Close, kept out of the default tab order.
    Me.MainSaveButton = New WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Height = 29, .Caption = "&Save", .DefaultTabStop = False}
    Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

    Me.OtherFileYNAnswerIDComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "OtherFileYNAnswerIDComboBox", .Height = 23}
    Me.OtherFileYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    ' The input controls set their design permission type to None, which the labels and Save
    ' button do not; every one of them still carries the security group.
    Me.OtherFileYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
    Me.OtherFileYNAnswerIDComboBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Other File?:"}
    Me.OtherFileYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    ' Multi-line free text, capped at 250,000 characters by MaxLength.
    Me.OtherInfoTextTextBox = New WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "OtherInfoTextTextBox", .Height = 23, .MaxLength = 250000, .IsMultiLine = True}
    Me.OtherInfoTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    Me.OtherInfoTextTextBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
    Me.OtherInfoTextTextBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Other Info:"}
    Me.OtherInfoTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    Me.OtherInfoYNAnswerIDComboBox = New WinForms.Controls.ComboBoxes.ComboBox With {.Name = "OtherInfoYNAnswerIDComboBox", .Height = 23}
    Me.OtherInfoYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    Me.OtherInfoYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = WinForms.Security.PermissionType.None
    Me.OtherInfoYNAnswerIDComboBox_Label = New WinForms.Controls.Labels.Label With {.Caption = "Any Other Info?:"}
    Me.OtherInfoYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
  End Sub

  ''' <summary>
  ''' This is the only key with a non-Nothing default. The others start as Nothing until the screen
  ''' assigns them, so code reading them must allow for no value.
  ''' </summary>
  Public Property AppScreenID As Integer? = 4883

  Public Property ClientID As Integer? = Nothing

  Public Property IsNotValidNationality As Boolean? = Nothing

  Public Property TaxReturnID As Integer? = Nothing

  Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

  Public Property VersionNo As Integer? = Nothing

  Public Property HeaderPanelTitleLabel As WinForms.Controls.Labels.Label Implements WinForms.Interfaces.IFields.HeaderPanelTitleLabel

  Public Property HeaderPanelSubTitleLabel As WinForms.Controls.Labels.Label Implements WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel

  ''' <summary>
  ''' Not created in the constructor, so it stays Nothing until assigned elsewhere.
  ''' </summary>
  Public Property HeaderPanelUserInfoLabel As WinForms.Controls.Labels.Label Implements WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

  Public Property MainSaveButton As WinForms.Controls.Buttons.Button
  Public Property MainCancelButton As WinForms.Controls.Buttons.Button

  Public Property OtherFileYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

  Public Property OtherFileYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

  Public Property OtherInfoTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label

  Public Property OtherInfoTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

  Public Property OtherInfoYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label

  Public Property OtherInfoYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
End Class
End Namespace
