' Holds the editor's controls and the plain values describing the loaded return, which DataBinder
' fills and reads and Controller hooks events onto. The constructor builds every control in code:
' white and yellow header labels, save and close buttons, a multi-line notes text box and a yes/no
' combo, each input with its caption label. The save button, both inputs and their labels share
' one security group, and the inputs are given Edit as their design permission.
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Silos.TaxReturn_VirtualCurrency
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports System.Drawing
Imports RalnoRo.WinForms.Security

Namespace TaxReturn_VirtualCurrency.Editor
Public Class Fields
    Implements IFields
    Private ReadOnly _cfg As Configuration

    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID As Integer? = 4880 ' 4880
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property ClientID As Integer?
    ''' <summary>
    ''' Set to False on the first refresh and overwritten from the cached row whenever a return is
    ''' loaded.
    ''' </summary>
    Public Property IsNotValidNationality As Boolean?
    ''' <summary>
    ''' Nothing means no return is loaded: DataBinder then skips the fetch and every cached value,
    ''' and Main_Save passes Nothing through and stores the ID it returns.
    ''' </summary>
    Public Property TaxReturnID As Integer?
    Public Property TaxReturnStatusID_IsFinal As Boolean?
    Public Property VirtualCurrencyNotesTextBox_Label As Label
    Public Property VirtualCurrencyNotesTextBox As NonMaskedTextBox
    Public Property VirtualCurrencyYNAnswerIDComboBox_Label As Label
    Public Property VirtualCurrencyYNAnswerIDComboBox As ComboBox

    Sub New(configuration As Configuration)
        _cfg = configuration

        HeaderPanelTitleLabel = New Label With {
        .Font = StyleHelper.GetFont(14, , ),
        .ForeColor = Color.White,
        .Caption = "Virtual Currency"}

        HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12, , ),
            .ForeColor = Color.Yellow
        }

        Dim CancelButtonExtension = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainCancelButton = CancelButtonExtension

        ' Marked as a data action and placed in the security group, unlike the close button.
        Dim MainSaveButtonExtension = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = MainSaveButtonExtension
        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Accepts up to 250000 characters over multiple lines; its Value is read back with CStr
        ' when saving.
        Dim VirtualCurrencyNotesTextBoxExtension = New NonMaskedTextBox With {.Name = "VirtualCurrencyNotesTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
        VirtualCurrencyNotesTextBox = VirtualCurrencyNotesTextBoxExtension
        VirtualCurrencyNotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        VirtualCurrencyNotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        VirtualCurrencyNotesTextBox_Label = New Label() With {.Caption = "Virtual Currency Notes:"}
        VirtualCurrencyNotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        Dim VirtualCurrencyYNAnswerIDComboBoxExtension = New ComboBox With {.Name = "VirtualCurrencyYNAnswerIDComboBox", .Height = 23}
        VirtualCurrencyYNAnswerIDComboBox = VirtualCurrencyYNAnswerIDComboBoxExtension
        VirtualCurrencyYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        VirtualCurrencyYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
        VirtualCurrencyYNAnswerIDComboBox_Label = New Label() With {.Caption = "Virtual Currency?:"}
        VirtualCurrencyYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

End Class
End Namespace
