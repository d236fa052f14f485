' Builds the control set for one editor screen: header labels, a Save and a Close button, a
' multi-line notes text box and five combo boxes, each with a caption label. It also holds
' nullable record state values. The constructor keeps the configuration and creates each control
' with fixed sizes and captions. Every input control and every input label is put in one security
' group, and each input also gets a Disabled design permission. The Save button joins that same
' group; the Close button does not.
#Region " Imports "

Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers

#End Region

Namespace TaxReturn_USProperty.Editor

Public Class Fields
  Implements IFields

#Region " Variables "

  ''' <summary>
  ''' Configuration handed in at construction. It is read-only, so it cannot be replaced for the
  ''' life of this instance.
  ''' </summary>
  Private ReadOnly _cfg As Configuration
#End Region

#Region " Properties "

  Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
  Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
  ''' <summary>
  ''' The constructor creates the title and subtitle labels but not this one, so it stays Nothing
  ''' until a caller assigns it.
  ''' </summary>
  Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

  ''' <summary>
  ''' This is the only ID with a non-Nothing default. The record IDs and flags below start as
  ''' Nothing, so Nothing means not yet set rather than zero or False.
  ''' </summary>
  Public Property AppScreenID As Integer? = 4872
  Public Property MainSaveButton As Button
  Public Property MainCancelButton As Button
  Public Property ClientID As Integer? = Nothing
  Public Property IsNotValidNationality As Boolean? = Nothing
  Public Property TaxReturnID As Integer? = Nothing
  Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
  Public Property USPropertyEnergySavingTextTextBox_Label As Label
  Public Property USPropertyEnergySavingTextTextBox As NonMaskedTextBox
  Public Property USPropertyEnergySavingYNAnswerIDComboBox_Label As Label
  Public Property USPropertyEnergySavingYNAnswerIDComboBox As ComboBox
  Public Property USPropertyFTBYNAnswerIDComboBox_Label As Label
  Public Property USPropertyFTBYNAnswerIDComboBox As ComboBox
  Public Property USPropertyPurchaseMonthComboBox_Label As Label
  Public Property USPropertyPurchaseMonthComboBox As ComboBox
  Public Property USPropertyPurchaseYearComboBox_Label As Label
  Public Property USPropertyPurchaseYearComboBox As ComboBox
  Public Property USPropertyYNAnswerIDComboBox_Label As Label
  Public Property USPropertyYNAnswerIDComboBox As ComboBox

#End Region

#Region " Constructor "

  Public Sub New(configuration As Configuration)
    _cfg = configuration

    ' The title gets 14-point white text and a fixed caption. The subtitle is 12-point yellow with
    ' no caption, so it shows nothing until its caption is set.
    HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "US Property"}
    HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

    ' Close has a Name but no security group, so it is not tied to the group that governs Save and
    ' the inputs. Both buttons are 29 high and not default tab stops.
    MainCancelButton = New Button() With {.Name = "CancelButton", .Height = 29, .DefaultTabStop = False, .Caption = "&Close"}
    ' IsDataAction marks Save as acting on data. It is the only button bound to the security
    ' group, which is set on the next line.
    MainSaveButton = New Button() With {.Height = 29, .DefaultTabStop = False, .Caption = "&Save", .IsDataAction = True}
    MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

    ' The notes box is multi-line with a 250000-character limit, yet it has the same 23 height as
    ' the combo boxes.
    USPropertyEnergySavingTextTextBox = New NonMaskedTextBox() With {.Name = "USPropertyEnergySavingTextTextBox", .Height = 23, .IsMultiLine = True, .MaxLength = 250000}
    USPropertyEnergySavingTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    ' Each input control gets the Disabled design permission right after its security group.
    ' Labels get only the security group.
    USPropertyEnergySavingTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
    USPropertyEnergySavingTextTextBox_Label = New Label() With {.Caption = "Energy Saving Notes:"}
    USPropertyEnergySavingTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
    USPropertyEnergySavingYNAnswerIDComboBox = New ComboBox() With {.Name = "USPropertyEnergySavingYNAnswerIDComboBox", .Height = 23}
    USPropertyEnergySavingYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    USPropertyEnergySavingYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
    USPropertyEnergySavingYNAnswerIDComboBox_Label = New Label() With {.Caption = "Energy Saving Improvements?:"}
    USPropertyEnergySavingYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
    USPropertyFTBYNAnswerIDComboBox = New ComboBox() With {.Name = "USPropertyFTBYNAnswerIDComboBox", .Height = 23}
    USPropertyFTBYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    USPropertyFTBYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
    USPropertyFTBYNAnswerIDComboBox_Label = New Label() With {.Caption = "First Time Home Buyer Credit?:"}
    USPropertyFTBYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
    ' Month and year are separate combo boxes, each with its own label, so a purchase date is
    ' picked as two separate values.
    USPropertyPurchaseMonthComboBox = New ComboBox() With {.Name = "USPropertyPurchaseMonthComboBox", .Height = 23}
    USPropertyPurchaseMonthComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    USPropertyPurchaseMonthComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
    USPropertyPurchaseMonthComboBox_Label = New Label() With {.Caption = "Purchase Date:"}
    USPropertyPurchaseMonthComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
    USPropertyPurchaseYearComboBox = New ComboBox() With {.Name = "USPropertyPurchaseYearComboBox", .Height = 23}
    USPropertyPurchaseYearComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    USPropertyPurchaseYearComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
    USPropertyPurchaseYearComboBox_Label = New Label() With {.Caption = "Purchase Year:"}
    USPropertyPurchaseYearComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
    USPropertyYNAnswerIDComboBox = New ComboBox() With {.Name = "USPropertyYNAnswerIDComboBox", .Height = 23}
    USPropertyYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
    USPropertyYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Disabled
    USPropertyYNAnswerIDComboBox_Label = New Label() With {.Caption = "US Property?:"}
    USPropertyYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

  End Sub
#End Region

End Class
End Namespace
