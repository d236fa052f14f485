' Builds, in one constructor, every control of a personal-details editor screen: the header
' labels, the Save and Close buttons, and an input control paired with a caption label for each
' data field. Each control built here except the Close button joins the "TDO Submissions" security
' group, and each input also gets a design permission type, which is Restricted for all but the
' email box. Required inputs set IsRequired and their label captions end in " *", so a change to
' one needs a matching change to the other. The nullable state properties start empty, apart from
' AppScreenID, and the constructor does not set them.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.Framework

Namespace TaxReturn_Client.Editor
''' <summary>
''' Only the three header labels implement IFields members; every other property is a plain public
''' member of this class.
''' </summary>
Public Class Fields

    Implements IFields

    ''' <summary>
    ''' Configuration given to the constructor; the field is ReadOnly, so it cannot be replaced
    ''' after construction.
    ''' </summary>
    Private ReadOnly _cfg As Configuration


    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' The constructor does not create this label, so it stays Nothing until a caller assigns it,
    ''' unlike the title and subtitle labels.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' The AppScreenID is retrieved from the ScreenInfo Class
    ''' </summary>
    Public Property AppScreenID As Integer? = 4814

    'Main Popup Menu
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button

    ''' <summary>
    ''' The ClientID is retrieved from the ScreenInfo Class. Last state stored in UserSetting.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing

    ''' <summary>
    ''' The HasProformaData field is retrieved from the ScreenInfo Class. Last state stored in UserSetting.
    ''' </summary>
    Public Property HasProformaData As Boolean? = Nothing


    ''' <summary>
    ''' The IsPlaceholderSocialSecurityNo field is retrieved from the ScreenInfo Class. Last state stored in UserSetting.
    ''' </summary>
    Public Property IsPlaceholderSocialSecurityNo As Boolean? = Nothing


    ''' <summary>
    ''' The TaxReturnID field is retrieved from the ScreenInfo Class. Last state stored in UserSetting.
    ''' </summary>
    Public Property TaxReturnID As Integer? = Nothing

    ''' <summary>
    ''' The TaxReturnStatusID_IsFinal field is retrieved from the ScreenInfo Class. Last state stored in UserSetting.
    ''' </summary>
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

    ''' <summary>
    ''' The IsUpdateName field is retrieved from the ScreenInfo Class. Last state stored in UserSetting.
    ''' </summary>
    Public Property IsUpdateName As Boolean? = Nothing


    'Controls on the screen

    Public Property BirthDateDatePicker_Label As Label
    Public Property BirthDateDatePicker As DatePicker


    Public Property CompositeSocialSecurityNoTextBox_Label As Label
    Public Property CompositeSocialSecurityNoTextBox As NonMaskedTextBox


    Public Property EmailAddressTextBox_Label As Label
    Public Property EmailAddressTextBox As NonMaskedTextBox


    Public Property FirstNameTextBox_Label As Label
    Public Property FirstNameTextBox As NonMaskedTextBox


    Public Property LastNameTextBox_Label As Label
    Public Property LastNameTextBox As NonMaskedTextBox


    Public Property MiddleNameTextBox_Label As Label
    Public Property MiddleNameTextBox As NonMaskedTextBox


    Public Property OccupationTextBox_Label As Label
    Public Property OccupationTextBox As NonMaskedTextBox


    Public Property PhoneCodeCountryIDComboBox_Label As Label
    Public Property PhoneCodeCountryIDComboBox As ComboBox


    Public Property PhoneNoTextBox_Label As Label
    Public Property PhoneNoTextBox As NonMaskedTextBox


    Public Property SexIDComboBox_Label As Label
    Public Property SexIDComboBox As ComboBox


    ''' <summary>
    ''' Initializes a NEW instance of the <see cref="Fields"/> class.
    ''' </summary>
    Public Sub New(configuration As Configuration)

        _cfg = configuration

        ' The title gets a fixed caption, while the subtitle gets only a font and a colour, so it
        ' shows no text until a caption is assigned.
        HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Personal Details"}
        HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

        ' Close is the only button given a Name, and no security group is set on it.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
        ' Save is marked as a data action and is placed in the security group, so permission
        ' settings apply to it but not to Close.
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}

        With MainSaveButton
            .ControlPermissions.SecurityGroup = "TDO Submissions"
        End With

        ' The picker's range runs from 1 January 1900 to 1 January 2050, and the custom format
        ' shows a date such as 5 March 1980 as 05 Mar 1980; it is optional, so its label has no
        ' asterisk.
        BirthDateDatePicker = New DatePicker With {.Name = "BirthDateDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
        BirthDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
        BirthDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Restricted
        ' Labels get the security group but no design permission type; only input controls set
        ' one.
        BirthDateDatePicker_Label = New Label With {.Caption = "Date of Birth:"}
        BirthDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' The social security number is required and capped at 11 characters, and the asterisk in
        ' its caption matches IsRequired.
        CompositeSocialSecurityNoTextBox = New NonMaskedTextBox With {.Name = "CompositeSocialSecurityNoTextBox", .IsRequired = True, .MaxLength = 11, .Height = 23}
        CompositeSocialSecurityNoTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        CompositeSocialSecurityNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Restricted
        CompositeSocialSecurityNoTextBox_Label = New Label With {.Caption = "Social Security No: *"}
        CompositeSocialSecurityNoTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        EmailAddressTextBox = New NonMaskedTextBox With {.Name = "EmailAddressTextBox", .Height = 23}
        EmailAddressTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' The email box is the only input marked Unrestricted, and it sets neither MaxLength nor
        ' IsRequired, so this constructor puts no limit on its length.
        EmailAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.Unrestricted
        EmailAddressTextBox_Label = New Label With {.Caption = "Email Address:"}
        EmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' First and last names share the 50-character limit and are both required, while the
        ' middle name is optional and allows 25 characters.
        FirstNameTextBox = New NonMaskedTextBox With {.Name = "FirstNameTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
        FirstNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        FirstNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Restricted
        FirstNameTextBox_Label = New Label With {.Caption = "First Name: *"}
        FirstNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        LastNameTextBox = New NonMaskedTextBox With {.Name = "LastNameTextBox", .IsRequired = True, .MaxLength = 50, .Height = 23}
        LastNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        LastNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Restricted
        LastNameTextBox_Label = New Label With {.Caption = "Last Name: *"}
        LastNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        MiddleNameTextBox = New NonMaskedTextBox With {.Name = "MiddleNameTextBox", .MaxLength = 25, .Height = 23}
        MiddleNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        MiddleNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Restricted
        MiddleNameTextBox_Label = New Label With {.Caption = "Middle Name:"}
        MiddleNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Occupation is optional and capped at 23 characters.
        OccupationTextBox = New NonMaskedTextBox With {.Name = "OccupationTextBox", .MaxLength = 23, .Height = 23}
        OccupationTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        OccupationTextBox.ControlPermissions.DesignPermissionType = PermissionType.Restricted
        OccupationTextBox_Label = New Label With {.Caption = "Occupation:"}
        OccupationTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' The phone country code combo is required, and no items are added to it here.
        PhoneCodeCountryIDComboBox = New ComboBox With {.Name = "PhoneCodeCountryIDComboBox", .IsRequired = True, .Height = 23}
        PhoneCodeCountryIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        PhoneCodeCountryIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Restricted
        PhoneCodeCountryIDComboBox_Label = New Label With {.Caption = "Phone Country Code: *"}
        PhoneCodeCountryIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Phone number is required and capped at 14 characters, and this constructor sets no
        ' format rule on it.
        PhoneNoTextBox = New NonMaskedTextBox With {.Name = "PhoneNoTextBox", .IsRequired = True, .MaxLength = 14, .Height = 23}
        PhoneNoTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        PhoneNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Restricted
        PhoneNoTextBox_Label = New Label With {.Caption = "Phone No: *"}
        PhoneNoTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Sex is the only combo box left optional, so its label has no asterisk.
        SexIDComboBox = New ComboBox With {.Name = "SexIDComboBox", .Height = 23}
        SexIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        SexIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Restricted
        SexIDComboBox_Label = New Label With {.Caption = "Sex:"}
        SexIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

End Class
End Namespace
