Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Common
Imports System.Drawing

Namespace TaxReturn_IPPIN.Editor
  ''' <summary>
  ''' Holds the controls and context values for the Identity Protection PIN editor. The constructor
  ''' builds the header labels, both buttons and the taxpayer and spouse input pairs, but never
  ''' assigns HeaderPanelUserInfoLabel, so that property is Nothing until something else sets it.
  ''' </summary>
  Public Class Fields : Implements IFields

    ''' <summary>
    ''' Configuration given to the constructor, kept for the lifetime of the instance.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Sub New(configuration As Configuration)
      _cfg = configuration

      With Me
        ' The title is size 14 white text with a fixed caption, so every instance shows the same
        ' heading.
        .HeaderPanelTitleLabel = New Label With {
          .Font = StyleHelper.GetFont(14, False, False),
          .ForeColor = Color.White,
          .Caption = "Identity Protection PIN"
        }

        ' The subtitle gets yellow size 12 text but no caption, so any text it shows has to be
        ' assigned after construction.
        .HeaderPanelSubTitleLabel = New Label With {
          .Font = StyleHelper.GetFont(12, False, False),
          .ForeColor = Color.Yellow
        }
        ' Both main buttons share a height of 29 and have DefaultTabStop turned off.
        .MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close",
                                             .Height = 29, .DefaultTabStop = False}

        ' Only Save is flagged IsDataAction. It is also the only button placed in the "TDO
        ' Submissions" security group, the same group as every input and label below.
        .MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save",
                                           .Height = 29, .DefaultTabStop = False}
        .MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' MaxLength 6 stops typing after six characters. Nothing here checks that those characters
        ' are digits.
        .IPPINTextBox = New NonMaskedTextBox With {.Name = "IPPINTextBox", .MaxLength = 6,
                                                   .Height = 23}
        With .IPPINTextBox
          .ControlPermissions.SecurityGroup = "TDO Submissions"
          ' The inputs get both a security group and the SetAllowedEnabled design permission,
          ' while their labels only get the group.
          .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.SetAllowedEnabled
        End With

        .IPPINTextBox_Label = New Label With {.Caption = "IP PIN:"}
        .IPPINTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' The yes/no answer combo is created with no items. SCREENDATA keeps a matching cache
        ' entry for its list.
        .IPPINYNAnswerIDComboBox = New ComboBox With {.Name = "IPPINYNAnswerIDComboBox",
                                                      .Height = 23}
        With .IPPINYNAnswerIDComboBox
          .ControlPermissions.SecurityGroup = "TDO Submissions"
          .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.SetAllowedEnabled
        End With

        .IPPINYNAnswerIDComboBox_Label = New Label With {.Caption = "Received IP PIN?:"}
        .IPPINYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' The spouse text box and combo copy the taxpayer's settings exactly, including the
        ' six-character limit and the permissions.
        .SpouseIPPINTextBox = New NonMaskedTextBox With {.Name = "SpouseIPPINTextBox", .MaxLength = 6,
                                                         .Height = 23}
        With .SpouseIPPINTextBox
          .ControlPermissions.SecurityGroup = "TDO Submissions"
          .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.SetAllowedEnabled
        End With

        .SpouseIPPINTextBox_Label = New Label With {.Caption = "Spouse IP PIN:"}
        .SpouseIPPINTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        .SpouseIPPINYNAnswerIDComboBox = New ComboBox With {.Name = "SpouseIPPINYNAnswerIDComboBox",
                                                            .Height = 23}
        With .SpouseIPPINYNAnswerIDComboBox
          .ControlPermissions.SecurityGroup = "TDO Submissions"
          .ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.SetAllowedEnabled
        End With

        .SpouseIPPINYNAnswerIDComboBox_Label = New Label With {.Caption = "Spouse Received IP PIN?:"}
        .SpouseIPPINYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      End With
    End Sub

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Unlike the other nullable context values, this one starts with a fixed screen ID instead of
    ''' Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5844
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

    ''' <summary>
    ''' These context values all start as Nothing, so code that reads them has to treat unset apart
    ''' from False or zero.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing
    Public Property InclSpouse_IsNo As Boolean? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

    ''' <summary>
    ''' Each input is paired with a label property named after it with a "_Label" suffix, and the
    ''' constructor fills every pair.
    ''' </summary>
    Public Property IPPINTextBox_Label As Label
    Public Property IPPINTextBox As NonMaskedTextBox
    Public Property IPPINYNAnswerIDComboBox_Label As Label
    Public Property IPPINYNAnswerIDComboBox As ComboBox
    Public Property SpouseIPPINTextBox_Label As Label
    Public Property SpouseIPPINTextBox As NonMaskedTextBox
    Public Property SpouseIPPINYNAnswerIDComboBox_Label As Label
    Public Property SpouseIPPINYNAnswerIDComboBox As ComboBox

  End Class
End Namespace
