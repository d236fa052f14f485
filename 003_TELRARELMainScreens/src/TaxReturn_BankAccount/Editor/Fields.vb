' Builds the controls for a bank account editor screen: header labels, Save and Close buttons, and
' four label and input pairs for account number, account type, routing number and a yes/no answer.
' The constructor creates each control, sets fonts, captions, lengths and heights, and puts the
' Save button, each input and each field label under the same "TDO Submissions" security group.
' Inputs also get Edit as their design permission. Nullable context properties for the client, tax
' return and final-status flag start as Nothing for other code to fill in.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_BankAccount.Editor
Public Class Fields : Implements IFields

    ''' <summary>
    ''' Holds the configuration passed to the constructor; it is only assigned here.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor never creates this label, so it stays Nothing until set from outside.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Defaults to 4813; the nullable properties below start as Nothing, so an unset value can be
    ''' told apart from zero or False.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4813
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

    Public Property ClientID As Integer? = Nothing
    Public Property IsNotValidNationality As Boolean? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

    Public Property USBankAccountNoTextBox_Label As Label
    Public Property USBankAccountNoTextBox As NonMaskedTextBox
    Public Property USBankAccountTypeIDComboBox_Label As Label
    Public Property USBankAccountTypeIDComboBox As ComboBox
    Public Property USBankRoutingNoTextBox_Label As Label
    Public Property USBankRoutingNoTextBox As NonMaskedTextBox
    Public Property USBankYNANswerIDComboBox_Label As Label
    Public Property USBankYNANswerIDComboBox As ComboBox

    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title has a fixed caption, while the subtitle gets no caption here, only its
        ' 12-point yellow style.
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Bank Account Details"}
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}

        ' Only the Close button is named, and it gets no security group. Both buttons share a
        ' height of 29 and are left out of default tab stops.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' The Save button is flagged as a data action and gated by the same security group as the
        ' fields.
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Account numbers are capped at 17 characters. Each input gets both the group and Edit
        ' design permission, while its label gets only the group.
        USBankAccountNoTextBox = New NonMaskedTextBox With {.Name = "USBankAccountNoTextBox", .MaxLength = 17, .Height = 23}
        USBankAccountNoTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        USBankAccountNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        USBankAccountNoTextBox_Label = New Label With {.Caption = "US Bank Account No:"}
        USBankAccountNoTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        USBankAccountTypeIDComboBox = New ComboBox With {.Name = "USBankAccountTypeIDComboBox", .Height = 23}
        USBankAccountTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        USBankAccountTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        USBankAccountTypeIDComboBox_Label = New Label With {.Caption = "Bank Account Type:"}
        USBankAccountTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Routing numbers are capped at 10 characters.
        USBankRoutingNoTextBox = New NonMaskedTextBox With {.Name = "USBankRoutingNoTextBox", .MaxLength = 10, .Height = 23}
        USBankRoutingNoTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        USBankRoutingNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        USBankRoutingNoTextBox_Label = New Label With {.Caption = "US Bank Routing No:"}
        USBankRoutingNoTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        USBankYNANswerIDComboBox = New ComboBox With {.Name = "USBankYNANswerIDComboBox", .Height = 23}
        USBankYNANswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        USBankYNANswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        USBankYNANswerIDComboBox_Label = New Label With {.Caption = "Bank Account Details?:"}
        USBankYNANswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

End Class
End Namespace
