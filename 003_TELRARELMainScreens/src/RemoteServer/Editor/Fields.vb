Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.CheckBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace RemoteServer.Editor

''' <summary>
''' Builds every header and screen control for the remote server editor and exposes them through
''' IFields. Each editable control and each label is tied to the System security group.
''' </summary>
Public Class Fields
    Implements IFields


    Private ReadOnly _cfg As Configuration


    ''' <summary>
    ''' Creates each control once and keeps it in a property. Controller, View and DataBinder all
    ''' work on these same instances. A control replaced after Controller has run would have none of
    ''' its handlers attached. HeaderPanelUserInfoLabel is the only control property that this
    ''' constructor leaves unset.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        'Header
        'HeaderPanelTitleLabel -------------------------------------------------------------------------------------------
        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14), .ForeColor = Color.White, .Caption = "Remote Server"}
        'HeaderPanelSubTitleLabel ----------------------------------------------------------------------------------------
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12), .ForeColor = Color.Yellow}
        'HeaderPanelUserInfoLabel ----------------------------------------------------------------------------------------
        '    Do Nothing, Handled By The Base Class


        'Screen
        'Buttons
        'MainCancelButton -----------------------------------------------------------------------------------------------
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        'MainSaveButton -------------------------------------------------------------------------------------------------
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        ' The Save button gets a security group but no DesignPermissionType. The Close button
        ' above is given no permission settings at all here.
        With MainSaveButton.ControlPermissions
            .SecurityGroup = "System"
        End With

        'ServerTypeIDComboBox --------------------------------------------------------------------------------
        ServerTypeIDComboBox = New ComboBox With {.Name = "ServerTypeIDComboBox", .Height = 23}
        ' Each input control gets the System group plus a Restricted design permission, while its
        ' label gets only the group. Labels and inputs are configured separately, so a new field
        ' needs both blocks.
        With ServerTypeIDComboBox.ControlPermissions
            .SecurityGroup = "System"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'ServerTypeIDComboBox_Label --------------------------------------------------------------------------
        ServerTypeIDComboBox_Label = New Label With {.Caption = "Server Type:"}
        ' A label carries only the security group, with no design permission, the same as every
        ' other label in this constructor.
        With ServerTypeIDComboBox_Label.ControlPermissions
            .SecurityGroup = "System"
        End With

        'AdminNameTextBox ------------------------------------------------------------------------------------
        AdminNameTextBox = New NonMaskedTextBox With {.Name = "AdminNameTextBox", .MaxLength = 50, .Height = 23}
        ' MaxLength 50 caps what can be typed as the admin name. DataBinder fills this box from
        ' the REMOTESERVERNAME column and saves it unchanged. GetScreenSubTitle shows it in the
        ' header once the record has an ID.
        With AdminNameTextBox.ControlPermissions
            .SecurityGroup = "System"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'AdminNameTextBox_Label ------------------------------------------------------------------------------
        AdminNameTextBox_Label = New Label With {.Caption = "Admin Name:"}
        With AdminNameTextBox_Label.ControlPermissions
            .SecurityGroup = "System"
        End With

        'DisplayNameTextBox ----------------------------------------------------------------------------------
        DisplayNameTextBox = New NonMaskedTextBox With {.Name = "DisplayNameTextBox", .MaxLength = 100, .Height = 23}
        ' The display name allows 100 characters. It is loaded from the DISPLAYNAME column and
        ' passed to Save as typed.
        With DisplayNameTextBox.ControlPermissions
            .SecurityGroup = "System"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'DisplayNameTextBox_Label ----------------------------------------------------------------------------
        DisplayNameTextBox_Label = New Label With {.Caption = "Display Name:"}
        With DisplayNameTextBox_Label.ControlPermissions
            .SecurityGroup = "System"
        End With

        'ServerNameTextBox -----------------------------------------------------------------------------------
        ServerNameTextBox = New NonMaskedTextBox With {.Name = "ServerNameTextBox", .MaxLength = 255, .Height = 23}
        ' The server name allows 255 characters. It is loaded from the SERVERNAME column.
        With ServerNameTextBox.ControlPermissions
            .SecurityGroup = "System"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'ServerNameTextBox_Label -----------------------------------------------------------------------------
        ServerNameTextBox_Label = New Label With {.Caption = "Server Name:"}
        With ServerNameTextBox_Label.ControlPermissions
            .SecurityGroup = "System"
        End With

        'PortTextBox -----------------------------------------------------------------------------------------
        PortTextBox = New MaskedNumericTextBox(Of Int32) With {.Name = "PortTextBox", .MinValue = 0, .MaxValue = 65535, .MaxLength = 5, .Height = 23}
        ' In the port box above, MinValue 0 and MaxValue 65535 bound the number. MaxLength 5 is
        ' just enough for the five digits of 65535. An entry such as 70000 also fits in five
        ' characters, so the value range, not the length, rules it out. DataBinder.Main_Save
        ' converts Value to Integer? before saving.
        With PortTextBox.ControlPermissions
            .SecurityGroup = "System"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'PortTextBox_Label -----------------------------------------------------------------------------------
        PortTextBox_Label = New Label With {.Caption = "Port:"}
        With PortTextBox_Label.ControlPermissions
            .SecurityGroup = "System"
        End With

        'UserNameTextBox -------------------------------------------------------------------------------------
        UserNameTextBox = New NonMaskedTextBox With {.Name = "UserNameTextBox", .MaxLength = 255, .Height = 23}
        ' The user name allows 255 characters. It is loaded from the USERNAME column.
        With UserNameTextBox.ControlPermissions
            .SecurityGroup = "System"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'UserNameTextBox_Label -------------------------------------------------------------------------------
        UserNameTextBox_Label = New Label With {.Caption = "User Name:"}
        With UserNameTextBox_Label.ControlPermissions
            .SecurityGroup = "System"
        End With

        'LoginPasswordTextBox --------------------------------------------------------------------------------
        LoginPasswordTextBox = New NonMaskedTextBox With {.Name = "LoginPasswordTextBox", .IsPassword = True, .MaxLength = 255, .Height = 23}
        ' IsPassword above changes only how the box displays its text. DataBinder still loads the
        ' LOGINPASSWORD column into Value and saves Value as an ordinary string.
        With LoginPasswordTextBox.ControlPermissions
            .SecurityGroup = "System"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'LoginPasswordTextBox_Label --------------------------------------------------------------------------
        LoginPasswordTextBox_Label = New Label With {.Caption = "Password:"}
        With LoginPasswordTextBox_Label.ControlPermissions
            .SecurityGroup = "System"
        End With

        'RootFolderTextBox -----------------------------------------------------------------------------------
        RootFolderTextBox = New NonMaskedTextBox With {.Name = "RootFolderTextBox", .MaxLength = 255, .Height = 23}
        ' The root folder and the UNC folder below both allow 255 characters. They map to the
        ' ROOTFOLDER and UNCFOLDER columns.
        With RootFolderTextBox.ControlPermissions
            .SecurityGroup = "System"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'RootFolderTextBox_Label -----------------------------------------------------------------------------
        RootFolderTextBox_Label = New Label With {.Caption = "Root Folder:"}
        With RootFolderTextBox_Label.ControlPermissions
            .SecurityGroup = "System"
        End With

        'UNCFolderTextBox ------------------------------------------------------------------------------------
        UNCFolderTextBox = New NonMaskedTextBox With {.Name = "UNCFolderTextBox", .MaxLength = 255, .Height = 23}
        With UNCFolderTextBox.ControlPermissions
            .SecurityGroup = "System"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'UNCFolderTextBox_Label ------------------------------------------------------------------------------
        UNCFolderTextBox_Label = New Label With {.Caption = "UNC Folder:"}
        With UNCFolderTextBox_Label.ControlPermissions
            .SecurityGroup = "System"
        End With

        'IsSecureCheckBox ------------------------------------------------------------------------------------
        IsSecureCheckBox = New CheckBox With {.Name = "IsSecureCheckBox", .Height = 23}
        ' DataBinder reads ISSECURE as a nullable Boolean with GetValueOrDefault, so a null in the
        ' record shows as unchecked. IsChecked is sent to Save as it stands.
        With IsSecureCheckBox.ControlPermissions
            .SecurityGroup = "System"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'IsSecureCheckBox_Label ------------------------------------------------------------------------------
        IsSecureCheckBox_Label = New Label With {.Caption = "Secure?:"}
        With IsSecureCheckBox_Label.ControlPermissions
            .SecurityGroup = "System"
        End With

        'EmailSignatureTextBox -------------------------------------------------------------------------------
        EmailSignatureTextBox = New NonMaskedTextBox With {.Name = "EmailSignatureTextBox", .IsMultiLine = True, .MaxLength = 4000, .Height = 81}
        ' The signature box is multi-line with a height of 81. View gives its row 87, which is 81
        ' plus the 6 bottom padding of the cell. MaxLength 4000 is far above the 255 of the other
        ' text boxes.
        With EmailSignatureTextBox.ControlPermissions
            .SecurityGroup = "System"
            .DesignPermissionType = PermissionType.Restricted
        End With
        'EmailSignatureTextBox_Label -------------------------------------------------------------------------
        EmailSignatureTextBox_Label = New Label With {.Caption = "Email Signature:"}
        With EmailSignatureTextBox_Label.ControlPermissions
            .SecurityGroup = "System"
        End With

    End Sub

#Region " Header "

    ''' <summary>
    ''' The three header labels are the only members here that implement IFields. View places Title
    ''' and SubTitle in the header, and UserInfo is left to whatever fills it outside this
    ''' constructor.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

    ''' <summary>
    ''' The buttons are not part of IFields. Controller attaches their Click handlers to
    ''' BusinessLogic, and View puts them in the footer.
    ''' </summary>
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

#Region " Screen - Entity Fields "

    ''' <summary>
    ''' Nothing means a new record. DataBinder copies SpawnParameters.RemoteServerID in on first
    ''' load and replaces it with the ID returned by a successful save. Both LoadScreenData and
    ''' GetScreenSubTitle branch on HasValue.
    ''' </summary>
    Public Property RemoteServerID As Integer? = Nothing

#End Region

#Region " Screen "

    ''' <summary>
    ''' Each label sits beside its input on one row of View.GetMainPanel. The properties are
    ''' writable, but View and Controller read them only after the constructor has filled them.
    ''' </summary>
    Public Property AdminNameTextBox_Label As Label
    Public Property AdminNameTextBox As NonMaskedTextBox
    Public Property DisplayNameTextBox_Label As Label
    Public Property DisplayNameTextBox As NonMaskedTextBox
    Public Property EmailSignatureTextBox_Label As Label
    Public Property EmailSignatureTextBox As NonMaskedTextBox
    Public Property IsSecureCheckBox_Label As Label
    Public Property IsSecureCheckBox As CheckBox
    Public Property LoginPasswordTextBox_Label As Label
    Public Property LoginPasswordTextBox As NonMaskedTextBox
    Public Property PortTextBox_Label As Label
    ''' <summary>
    ''' The port box is typed to Int32, which matches the Integer? that DataBinder reads from PORT
    ''' and writes back on save.
    ''' </summary>
    Public Property PortTextBox As MaskedNumericTextBox(Of Int32)
    Public Property RootFolderTextBox_Label As Label
    Public Property RootFolderTextBox As NonMaskedTextBox
    Public Property ServerNameTextBox_Label As Label
    Public Property ServerNameTextBox As NonMaskedTextBox
    Public Property ServerTypeIDComboBox_Label As Label
    ''' <summary>
    ''' DataBinder calls Initialize on this combo box with the server type list before it sets
    ''' SelectedValue, so the saved type can be matched among the items.
    ''' </summary>
    Public Property ServerTypeIDComboBox As ComboBox
    Public Property UNCFolderTextBox_Label As Label
    Public Property UNCFolderTextBox As NonMaskedTextBox
    Public Property UserNameTextBox_Label As Label
    Public Property UserNameTextBox As NonMaskedTextBox
#End Region

End Class

End Namespace
