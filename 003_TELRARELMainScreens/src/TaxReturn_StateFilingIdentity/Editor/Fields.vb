' Builds the controls for a state filing identity editor and holds them alongside record-level
' values such as client, tax return and version. The constructor creates every control at once:
' header labels, Save and Close buttons, and a label-plus-input pair for each identity field,
' first for the taxpayer and then for the spouse. Each input joins the "TDO Submissions" security
' group with an Enabled design permission, while its label joins only the group. Other code
' reaches the controls through the public properties; only the three header labels are mapped to
' IFields.
Imports System.Runtime.CompilerServices
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons

Namespace TaxReturn_StateFilingIdentity.Editor
    ''' <summary>
    ''' Implements IFields only through the three header label properties; the buttons, identity
    ''' controls and nullable values are public members of this class alone.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Once this returns, every control property holds an instance except
        ''' HeaderPanelUserInfoLabel, which is not created here and stays Nothing until assigned.
        ''' </summary>
        Public Sub New(configuration As Configuration)
            _cfg = configuration
            'Header Panel Fields
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14),
                .ForeColor = Color.White,
                .Caption = "State Filing Identity"
            }
            ' No Caption is set on the subtitle here, unlike the title label.
            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12),
                .ForeColor = Color.Yellow
            }

            'Buttons
            MainCancelButton = New Button With {.Name = "CancelButton",
                    .Caption = "&Close",
                    .Height = 29,
                    .DefaultTabStop = False}

            ' Save is flagged as a data action and Close is not; both share height 29 and have
            ' DefaultTabStop turned off.
            MainSaveButton = New Button With {.IsDataAction = True,
                    .Caption = "&Save",
                    .Height = 29,
                    .DefaultTabStop = False}
            ' Only Save is put in the security group; the Close button gets no group here.
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

'state filing identity controls for all taxpayers
IdentityExpiryDateDatePicker = New DatePicker With { .Name = "IdentityExpiryDateDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd/MM/yyyy", .Height = 23}
' Each input gets both the security group and the Enabled design permission, but its label gets
' only the group, so a new field needs all three lines. The bounds read the same day-first or
' month-first because both parts are 01, matching the dd/MM/yyyy display.
IdentityExpiryDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
IdentityExpiryDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
' Caption text is what the user sees beside the picker.
IdentityExpiryDateDatePicker_Label = New Label With {.Caption = "ID Expiry Date:"}
IdentityExpiryDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
' Uses the same 1900 to 2050 bounds and day-first format as the expiry picker, so a change to one
' should usually be mirrored.
IdentityIssueDateDatePicker = New DatePicker With { .Name = "IdentityIssueDateDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd/MM/yyyy", .Height = 23}
IdentityIssueDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
IdentityIssueDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
IdentityIssueDateDatePicker_Label = New Label With {.Caption = "ID Issue Date:"}
IdentityIssueDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
' No items or data source are set on this combo box here, so it starts empty.
IdentityIssuingUSStateIDComboBox = New ComboBox With { .Name = "IdentityIssuingUSStateIDComboBox", .Height = 23}
IdentityIssuingUSStateIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
IdentityIssuingUSStateIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
IdentityIssuingUSStateIDComboBox_Label = New Label With {.Caption = "Issuing State:"}
IdentityIssuingUSStateIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
' MaxLength 40 caps the ID number length; the spouse box uses the same limit.
IdentityNoTextBox = New NonMaskedTextBox With { .Name = "IdentityNoTextBox", .MaxLength = 40, .Height = 23}
IdentityNoTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
IdentityNoTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
IdentityNoTextBox_Label = New Label With {.Caption = "ID No:"}
IdentityNoTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
' Like the issuing state box, this combo box has no items assigned in this constructor.
IdentityTypeIDComboBox = New ComboBox With { .Name = "IdentityTypeIDComboBox", .Height = 23}
IdentityTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
IdentityTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
IdentityTypeIDComboBox_Label = New Label With {.Caption = "ID Type:"}
IdentityTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
'state filing identity controls for spouse
SpouseIdentityExpiryDateDatePicker = New DatePicker With { .Name = "SpouseIdentityExpiryDateDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd/MM/yyyy", .Height = 23}
' The spouse block mirrors the taxpayer block line for line, with control names prefixed "Spouse"
' and captions prefixed "Spouse ", so the two blocks should be kept in step.
SpouseIdentityExpiryDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
SpouseIdentityExpiryDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
SpouseIdentityExpiryDateDatePicker_Label = New Label With {.Caption = "Spouse ID Expiry Date:"}
SpouseIdentityExpiryDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
SpouseIdentityIssueDateDatePicker = New DatePicker With { .Name = "SpouseIdentityIssueDateDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd/MM/yyyy", .Height = 23}
SpouseIdentityIssueDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
SpouseIdentityIssueDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
SpouseIdentityIssueDateDatePicker_Label = New Label With {.Caption = "Spouse ID Issue Date:"}
SpouseIdentityIssueDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
SpouseIdentityIssuingUSStateIDComboBox = New ComboBox With { .Name = "SpouseIdentityIssuingUSStateIDComboBox", .Height = 23}
SpouseIdentityIssuingUSStateIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
SpouseIdentityIssuingUSStateIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
SpouseIdentityIssuingUSStateIDComboBox_Label = New Label With {.Caption = "Spouse ID Issuing State:"}
SpouseIdentityIssuingUSStateIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
' Keeps the same 40-character limit as the taxpayer ID number.
SpouseIdentityNoTextBox = New NonMaskedTextBox With { .Name = "SpouseIdentityNoTextBox", .MaxLength = 40, .Height = 23}
SpouseIdentityNoTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
SpouseIdentityNoTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
SpouseIdentityNoTextBox_Label = New Label With {.Caption = "Spouse ID No:"}
SpouseIdentityNoTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
' Last control created; it follows the same group and permission pattern as the rest.
SpouseIdentityTypeIDComboBox = New ComboBox With { .Name = "SpouseIdentityTypeIDComboBox", .Height = 23}
SpouseIdentityTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
SpouseIdentityTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enabled
SpouseIdentityTypeIDComboBox_Label = New Label With {.Caption = "Spouse ID Type:"}
SpouseIdentityTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        End Sub

        ''' <summary>
        ''' Held from construction; nothing in this class reads it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Part of IFields but never assigned in the constructor, so callers must allow for
        ''' Nothing.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Starts with a fixed screen number, unlike the other nullable values, which start as
        ''' Nothing.
        ''' </summary>
        Public Property AppScreenID As Integer? = 5526

        ''' <summary>
        ''' Both buttons are set in the constructor but are not mapped to IFields.
        ''' </summary>
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button

        ''' <summary>
        ''' These nullable values start as Nothing, so a Boolean? here has three states and Nothing
        ''' means not yet known rather than False.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing
        Public Property HasStateFilingIdentity_IsAllSpouse As Boolean? = Nothing
        Public Property HasStateFilingIdentity_IsAllTaxPayer As Boolean? = Nothing
        Public Property IsNotValidNationality As Boolean? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        Public Property VersionNo As Integer? = Nothing
        ''' <summary>
        ''' Setters are public, so assigning a new control after construction replaces the
        ''' configured one, and the new one lacks the caption, bounds and permissions applied in the
        ''' constructor.
        ''' </summary>
        Public Property IdentityExpiryDateDatePicker_Label As Label
        Public Property IdentityExpiryDateDatePicker As DatePicker
        Public Property IdentityIssueDateDatePicker_Label As Label
        Public Property IdentityIssueDateDatePicker As DatePicker
        Public Property IdentityIssuingUSStateIDComboBox_Label As Label
        Public Property IdentityIssuingUSStateIDComboBox As ComboBox
        Public Property IdentityNoTextBox_Label As Label
        Public Property IdentityNoTextBox As NonMaskedTextBox
        Public Property IdentityTypeIDComboBox_Label As Label
        Public Property IdentityTypeIDComboBox As ComboBox
        ''' <summary>
        ''' Spouse properties pair each label with its input in the same order as the taxpayer ones
        ''' above.
        ''' </summary>
        Public Property SpouseIdentityExpiryDateDatePicker_Label As Label
        Public Property SpouseIdentityExpiryDateDatePicker As DatePicker
        Public Property SpouseIdentityIssueDateDatePicker_Label As Label
        Public Property SpouseIdentityIssueDateDatePicker As DatePicker
        Public Property SpouseIdentityIssuingUSStateIDComboBox_Label As Label
        Public Property SpouseIdentityIssuingUSStateIDComboBox As ComboBox
        Public Property SpouseIdentityNoTextBox_Label As Label
        Public Property SpouseIdentityNoTextBox As NonMaskedTextBox
        Public Property SpouseIdentityTypeIDComboBox_Label As Label
        Public Property SpouseIdentityTypeIDComboBox As ComboBox
    End Class
End Namespace
