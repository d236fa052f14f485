' Builds and holds the controls and screen state for an editor of a child care provider record.
' The constructor creates each control once, setting its fonts, heights, captions, required flags,
' length limits and permissions, and keeps the passed configuration in _cfg. The header labels are
' exposed through IFields. The nullable screen-specific values start as Nothing and are left for
' other code to fill.
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Listboxes

Namespace TaxDependentProvider.Editor
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region "PANEL HOLDER MAIN 1 -- HEADER BAR"

    Private ReadOnly _cfg As Configuration
    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Starts at a fixed value, unlike the screen-specific state below, which starts as Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5520

    ''' <summary>
    ''' All four buttons are created in the constructor. Save, Delete and the address button are
    ''' flagged IsDataAction and tied to the security group, while Close is neither.
    ''' </summary>
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button
    Public Property Main_EditAddressButton As Button


#End Region

#Region "Screen Specific Fields Below........"

    ''' <summary>
    ''' These are nullable, so an unset value stays Nothing and can be told apart from False or zero
    ''' until other code assigns it.
    ''' </summary>
    Public Property HasProformaData As Boolean? = Nothing
    Public Property ProviderAddressID As Integer? = Nothing
    Public Property TaxDependentProviderFullName As String = Nothing
    Public Property TaxDependentProviderID As Integer? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property InclSpouse_IsNo As Boolean? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

    Public Property ProviderNameTextBox_Label As Label
    Public Property ProviderNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property ProviderRefTextBox_Label As Label
    Public Property ProviderRefTextBox As TextBoxes.NonMaskedTextBox
    Public Property ProviderTypeIDComboBox_Label As Label
    Public Property ProviderTypeIDComboBox As ComboBoxes.ComboBox
    Public Property TSJTypeIDComboBox_Label As Label
    Public Property TSJTypeIDComboBox As ComboBoxes.ComboBox
    Public Property ProviderFullAddressTextBox_Label As Label
    Public Property ProviderFullAddressTextBox As TextBoxes.NonMaskedTextBox


#End Region

    Public Sub New(ByVal configuration As Configuration)
        _cfg = configuration

        ' The title gets a fixed caption in white at size 14, while the subtitle gets only a
        ' yellow size 12 font and no caption here.
        HeaderPanelTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(14, False),
            .ForeColor = Color.White,
            .Caption = "Child Care Provider"
        }
        HeaderPanelSubTitleLabel = New Label With {
            .Font = StyleHelper.GetFont(12, False),
            .ForeColor = Color.Yellow
        }

        ' The three main buttons share height 29 and all set DefaultTabStop to False.
        MainCancelButton = New Button With {
            .Name = "CancelButton",
            .Height = 29,
            .Caption = "&Close",
            .DefaultTabStop = False
        }

        MainSaveButton = New Button With {
            .Height = 29,
            .Caption = "&Save",
            .DefaultTabStop = False,
            .IsDataAction = True
        }
        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        MainDeleteButton = New Button With {
            .Height = 29,
            .Caption = "&Delete",
            .DefaultTabStop = False,
            .IsDataAction = True
        }
        MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' Height 23 matches the text boxes and combo boxes rather than the 29 of the main buttons.
        Main_EditAddressButton = New Button With {
            .Caption = ">>",
            .Name = "EditAddress",
            .Height = 23,
            .IsDataAction = True
        }
        Main_EditAddressButton.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' IsRequired goes with the asterisk in the label caption. The name is capped at 100
        ' characters and, like the other editable inputs, gets READ_AND_WRITE design permission in
        ' the shared security group.
        ProviderNameTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ProviderNameTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
        ProviderNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ProviderNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.READ_AND_WRITE
        ProviderNameTextBox_Label = New Label With {.Caption = "Provider Name: *"}
        ProviderNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' The reference box leaves IsRequired unset, and its label carries no asterisk. It shares
        ' the 100 character limit.
        ProviderRefTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ProviderRefTextBox", .MaxLength = 100, .Height = 23}
        ProviderRefTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ProviderRefTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.READ_AND_WRITE
        ProviderRefTextBox_Label = New Label With {.Caption = "Provider EIN / SSN:"}
        ProviderRefTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' Both combo boxes are required, and neither sets a MaxLength.
        ProviderTypeIDComboBox = New ComboBoxes.ComboBox With {.Name = "ProviderTypeIDComboBox", .IsRequired = True, .Height = 23}
        ProviderTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ProviderTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.READ_AND_WRITE
        ProviderTypeIDComboBox_Label = New Label With {.Caption = "Type of Provider: *"}
        ProviderTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        TSJTypeIDComboBox = New ComboBoxes.ComboBox With {.Name = "TSJTypeIDComboBox", .IsRequired = True, .Height = 23}
        TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.READ_AND_WRITE
        TSJTypeIDComboBox_Label = New Label With {.Caption = "Provided to: *"}
        TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Unlike the other inputs, the address box gets READ_ONLY design permission. It is
        ' multi-line while keeping height 23.
        ProviderFullAddressTextBox = New TextBoxes.NonMaskedTextBox With {.Name = "ProviderFullAddressTextBox", .IsMultiLine = True, .Height = 23}
        ProviderFullAddressTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ProviderFullAddressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.READ_ONLY
        ProviderFullAddressTextBox_Label = New Label With {.Caption = "Provider Address *:"}
        ProviderFullAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

End Class
End Namespace
