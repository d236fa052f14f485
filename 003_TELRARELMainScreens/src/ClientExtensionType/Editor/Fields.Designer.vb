Imports RalnoRo.WinForms.Security

Namespace ClientExtensionType.Editor
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

#Region "Fields"

    Private ReadOnly _cfg As Configuration

#End Region

    Public Sub New(configuration As Configuration)

        _cfg = configuration

        ' Standard Static Header Controls
        HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "Client Extension Type"}
        HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = System.Drawing.Color.Yellow}

        ' Standard Header, Main and Footer Buttons
        MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "Extensions"
        MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
        MainDeleteButton.ControlPermissions.SecurityGroup = "Extensions"

        ExtensionDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "ExtensionDateDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
        ExtensionDateDatePicker.ControlPermissions.SecurityGroup = "Extensions"
        ExtensionDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
        ExtensionDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Extension Date:"}
        ExtensionDateDatePicker_Label.ControlPermissions.SecurityGroup = "Extensions"
        ExtensionStatusIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ExtensionStatusIDComboBox", .IsRequired = True, .Height = 23}
        ExtensionStatusIDComboBox.ControlPermissions.SecurityGroup = "Extensions"
        ExtensionStatusIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
        ExtensionStatusIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Extension Status: *"}
        ExtensionStatusIDComboBox_Label.ControlPermissions.SecurityGroup = "Extensions"
        TaxYearTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer) With {.Name = "TaxYearTextBox", .IsRequired = True, .FormatString = "d0", .Height = 23}
        TaxYearTextBox.ControlPermissions.SecurityGroup = "Extensions"
        TaxYearTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        TaxYearTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Tax Year: *"}
        TaxYearTextBox_Label.ControlPermissions.SecurityGroup = "Extensions"
        ClientNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "ClientNameTextBox", .Height = 23}
        ClientNameTextBox.ControlPermissions.SecurityGroup = "Extensions"
        ClientNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        ClientNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Client:"}
        ClientNameTextBox_Label.ControlPermissions.SecurityGroup = "Extensions"
        ExtensionTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "ExtensionTypeIDComboBox", .IsRequired = True, .Height = 23}
        ExtensionTypeIDComboBox.ControlPermissions.SecurityGroup = "Extensions"
        ExtensionTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.NoAccess
        ExtensionTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Extension Type: *"}
        ExtensionTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "Extensions"
        TaxAuthorityNameTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox With {.Name = "TaxAuthorityNameTextBox", .Height = 23}
        TaxAuthorityNameTextBox.ControlPermissions.SecurityGroup = "Extensions"
        TaxAuthorityNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
        TaxAuthorityNameTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Tax Authority:"}
        TaxAuthorityNameTextBox_Label.ControlPermissions.SecurityGroup = "Extensions"
    End Sub
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel
    Public Property AppScreenID() As Integer? = 4725
    Public Property MainSaveButton() As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton() As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainDeleteButton() As RalnoRo.WinForms.Controls.Buttons.Button
#Region "Properties Region"
    Public Property ClientExtensionTypeID() As Integer? = Nothing ' ClientExtensionType Data ID
    Public Property ClientID() As Integer? = Nothing ' ClientExtensionType Parent Data ID
    Public Property FilterProjectTypeID() As Integer? = Nothing ' ClientExtensionType PROPERTY- project type filter
    Public Property IsFiled() As Boolean? = Nothing ' ClientExtensionType PROPERTY- shows if the extension has been completely processed or not.
    Public Property TaxAuthorityID() As Integer? = Nothing ' ClientExtensionType PROPERTY- ID for the TaxAuthority for the extension.
#End Region
    Public Property ExtensionDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ExtensionDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property ExtensionStatusIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ExtensionStatusIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property TaxYearTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TaxYearTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property ClientNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ClientNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property ExtensionTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property ExtensionTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property TaxAuthorityNameTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TaxAuthorityNameTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

End Class
End Namespace
