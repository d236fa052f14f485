' Builds the address editor screen's controls in its constructor and exposes them as properties
' through IFields. These are the header labels, the action buttons, and paired caption and input
' controls. Every input and its caption label is tagged with the same security group, and each
' input also gets a read-only design permission type. The plain nullable properties beside the
' controls carry address data that this class itself never fills.
Imports System.Data.SqlClient

Imports TELRAREL.Common
Imports TELRAREL.Common.Helpers
Imports TELRAREL.Main.Helpers
Imports TELRAREL.Main.Screens.Support
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace Address.Editor
Public Class Fields : Implements IFields
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
    ''' <summary>
    ''' Nullable, but initialised to a fixed value, so it is non-null unless a caller clears it.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4166

    ''' <summary>
    ''' Holds the configuration passed to the constructor; the constructor only stores it.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Each block creates a control before touching its ControlPermissions, since setting
    ''' permissions on a control that does not yet exist would fail with a null reference.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        _cfg = configuration

        ' The title font is 14 against 12 for the subtitle, and the subtitle gets no caption here.
        ' HeaderPanelUserInfoLabel is not created in this constructor, so it stays Nothing after
        ' construction.
        HeaderPanelTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(14, False, False),
            .ForeColor = Color.White,
            .Caption = "Address"
        }

        HeaderPanelSubTitleLabel = New Label() With {
            .Font = StyleHelper.GetFont(12, False, False),
            .ForeColor = Color.Yellow
        }

        ' Close is the only main button given a Name. Unlike Save and Delete, it is not marked
        ' IsDataAction and gets no security group.
        MainCancelButton = New Button With {
            .Name = "CancelButton",
            .Height = 29,
            .DefaultTabStop = False,
            .Caption = "&Close"
        }

        ' Save and Delete are flagged IsDataAction and placed in the TDO Submissions group. Both
        ' are 29 high, taller than the 23-high inputs and map button.
        MainSaveButton = New Button With {
            .Height = 29,
            .DefaultTabStop = False,
            .IsDataAction = True,
            .Caption = "&Save"
        }

        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        MainDeleteButton = New Button With {
            .Height = 29,
            .DefaultTabStop = False,
            .IsDataAction = True,
            .Caption = "&Delete"
        }

        MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' The map button is explicitly not a data action but still shares the security group. Its
        ' Name is the property name without the Main_ prefix and Button suffix.
        Main_ExtPostcodeMapButton = New Button With {
            .Caption = "M&ap",
            .Name = "ExtPostcodeMap",
            .Height = 23,
            .IsDataAction = False
        }

        Main_ExtPostcodeMapButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Country, street address and town are the only inputs marked IsRequired, and only their
        ' labels end in " *". A change to a required flag should therefore be matched in the label
        ' caption.
        CountryIDComboBox = New ComboBox() With {
            .Name = "CountryIDComboBox",
            .IsRequired = True,
            .Height = 23
        }

        CountryIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' Each input gets DesignPermissionType ReadOnly, while its label gets only the security
        ' group.
        CountryIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        CountryIDComboBox_Label = New Label With {
            .Caption = "Country: *"
        }

        CountryIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' MaxLength limits entry: county 17, post/zip code 10, street address 58 and town 40
        ' characters. For example, a 12-character postcode does not fit the 10-character limit.
        CountyTextBox = New NonMaskedTextBox() With {
            .Name = "CountyTextBox",
            .Height = 23,
            .MaxLength = 17
        }
        CountyTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        CountyTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        CountyTextBox_Label = New Label With {
            .Caption = "County:"
        }

        CountyTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        PostCodeTextBox = New NonMaskedTextBox() With {
            .Name = "PostCodeTextBox",
            .Height = 23,
            .MaxLength = 10
        }

        PostCodeTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        PostCodeTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        PostCodeTextBox_Label = New Label With {
            .Caption = "Post / Zip Code:"
        }

        PostCodeTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        StreetAddressTextBox = New NonMaskedTextBox() With {
            .Name = "StreetAddressTextBox",
            .IsRequired = True,
            .MaxLength = 58,
            .Height = 23
        }

        StreetAddressTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        StreetAddressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        StreetAddressTextBox_Label = New Label With {
            .Caption = "Street Address: *"
        }

        StreetAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        TownTextBox = New NonMaskedTextBox With {
            .Name = "TownTextBox",
            .IsRequired = True,
            .MaxLength = 40,
            .Height = 23
        }

        TownTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        TownTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        TownTextBox_Label = New Label With {
            .Caption = "Town / City: *"
        }

        TownTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' The US state input is not flagged IsRequired, unlike country.
        USStateIDComboBox = New ComboBox With {
            .Name = "USStateIDComboBox",
    .Height = 23
}

        USStateIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        USStateIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly

        USStateIDComboBox_Label = New Label With {
            .Caption = "US State:"
        }

        USStateIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
    End Sub

    ''' <summary>
    ''' These are declared after the constructor but assigned in it; declaration order inside a VB
    ''' class does not affect this.
    ''' </summary>
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button

    Public Property Main_ExtPostcodeMapButton As Button
    ''' <summary>
    ''' These data properties default to Nothing and are not tied to any control here. IsUS is
    ''' Boolean?, so Nothing stays distinct from False.
    ''' </summary>
    Public Property AddressID As Integer? = Nothing

    Public Property ApartmentNo As String = Nothing
    Public Property IsUS As Boolean? = Nothing
    Public Property PostcodeUrl As String = Nothing
    Public Property ShortAddress As String = Nothing

    Public Property CountryIDComboBox_Label As Label
    Public Property CountryIDComboBox As ComboBox
    Public Property CountyTextBox_Label As Label
    Public Property CountyTextBox As NonMaskedTextBox
    Public Property PostCodeTextBox_Label As Label
    Public Property PostCodeTextBox As NonMaskedTextBox
    Public Property StreetAddressTextBox_Label As Label
    Public Property StreetAddressTextBox As NonMaskedTextBox
    Public Property TownTextBox_Label As Label
    Public Property TownTextBox As NonMaskedTextBox
    Public Property USStateIDComboBox_Label As Label
    Public Property USStateIDComboBox As ComboBox
End Class
End Namespace
