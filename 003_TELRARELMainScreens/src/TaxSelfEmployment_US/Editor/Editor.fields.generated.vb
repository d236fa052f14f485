' Builds the control set and screen state for an editor form for a US self-employment income
' record, holding them as public properties that the rest of the screen reads and binds. Only the
' constructor does any work: it stores the configuration and then creates every control in one
' pass, giving each its caption, size limits, number or date format and access settings. Each
' business field is a pair of an input control and its caption label. The screen-state properties
' start unset and are filled in elsewhere, and only after the constructor has run are the control
' properties non-Nothing, apart from HeaderPanelUserInfoLabel.
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace TaxSelfEmployment_US.Editor

    ''' <summary>
    ''' Implements IFields, so code that works through that interface reaches the three header
    ''' labels via the interface members, while every other control and value is reached only
    ''' through this concrete class.
    ''' </summary>
    Public Class Fields

        Implements IFields

#Region "Screen instance variables"

        ''' <summary>
        ''' ReadOnly, so it can be assigned only in the constructor and keeps the configuration
        ''' object passed there for the life of this instance.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' The title and subtitle labels are created in the constructor; HeaderPanelUserInfoLabel
        ''' is not, so it stays Nothing until some other code assigns it.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

#End Region

#Region "General/Footer Zone controls"

        ''' <summary>
        ''' Unlike the screen properties below, which start as Nothing, this one starts at 4953.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4953
        ''' <summary>
        ''' The constructor fills in all four footer buttons; Save, Delete and the address button
        ''' share one security group, while Close gets none.
        ''' </summary>
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button
        Public Property Main_EditAddressButton As Button

#End Region

#Region "Screen Properties"

        ''' <summary>
        ''' All of these are nullable and start as Nothing, so readers must tell "not yet set" apart
        ''' from False or zero before branching on them.
        ''' </summary>
        Public Property AddressID As Integer? = Nothing
        Public Property CurrencyID As Integer? = Nothing
        ''' <summary>
        ''' The two proforma flags are separate properties, and nothing in this class keeps one the
        ''' inverse of the other, so each has to be set on its own.
        ''' </summary>
        Public Property HasNoProformaData As Boolean? = Nothing
        Public Property HasProformaData As Boolean? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxSelfEmploymentID As Integer? = Nothing
        Public Property InclSpouse_IsNo As Boolean? = Nothing
        ''' <summary>
        ''' These version flags are not derived from VersionNo here; whoever sets VersionNo must
        ''' also set the matching flags.
        ''' </summary>
        Public Property IsVersion2OrGreater As Boolean? = Nothing
        Public Property IsVersion3OrLess As Boolean? = Nothing
        Public Property IsVersion4OrGreater As Boolean? = Nothing
        Public Property UsedHome_IsYes As Boolean? = Nothing
        Public Property VersionNo As Integer? = Nothing
#End Region

#Region "Table:TaxSelfEmployment Controls"

        ''' <summary>
        ''' Each table field is a label plus an input control, and both halves get their settings in
        ''' the constructor.
        ''' </summary>
        Public Property BusinessActivityAreaIDComboBox_Label As Label
        Public Property BusinessActivityAreaIDComboBox As ComboBox

        Public Property BusinessNameTextBox_Label As Label
        Public Property BusinessNameTextBox As NonMaskedTextBox

        Public Property BusinessSqFtTextBox_Label As Label
        Public Property BusinessSqFtTextBox As MaskedNumericTextBox(Of Integer)

        Public Property ExpenseYNAnswerIDComboBox_Label As Label
        Public Property ExpenseYNAnswerIDComboBox As ComboBox

        Public Property HomeSqFtTextBox_Label As Label
        Public Property HomeSqFtTextBox As MaskedNumericTextBox(Of Integer)

        Public Property IncomeTextBox_Label As Label
        Public Property IncomeTextBox As MaskedNumericTextBox(Of Decimal)

        Public Property NotesTextBox_Label As Label
        Public Property NotesTextBox As NonMaskedTextBox

        Public Property OtherBusinessActivityNameTextBox_Label As Label
        Public Property OtherBusinessActivityNameTextBox As NonMaskedTextBox

        Public Property PriorYearIncomeUSDTextBox_Label As Label
        Public Property PriorYearIncomeUSDTextBox As MaskedNumericTextBox(Of Decimal)

        Public Property StartDateDatePicker_Label As Label
        Public Property StartDateDatePicker As DatePicker

        Public Property TSJTypeIDComboBox_Label As Label
        Public Property TSJTypeIDComboBox As ComboBox

        Public Property UsedHomeYNAnswerIDComboBox_Label As Label
        Public Property UsedHomeYNAnswerIDComboBox As ComboBox

#End Region

#Region "User Controls"
        Public Property BusinessActivityIDComboBox_Label As Label
        Public Property BusinessActivityIDComboBox As ComboBox
        Public Property CurrencyCodeTextBox As NonMaskedTextBox

        Public Property FullAddressTextBox_Label As Label
        Public Property FullAddressTextBox As NonMaskedTextBox
#End Region

        ''' <summary>
        ''' Creates every control in a fixed order: header labels, footer buttons, table fields,
        ''' then the user controls, so all properties but HeaderPanelUserInfoLabel are ready once it
        ''' returns.
        ''' </summary>
        Sub New(configuration As Configuration)

            _cfg = configuration

#Region "Screen Control initialization"

            ' The title caption is fixed here; the subtitle below gets only a font and colour.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False),
                                                    .ForeColor = Color.White, .Caption = "US Self-Employment Income"}
            ' Created with no caption, so it shows blank until another part of the screen assigns
            ' one.
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False),
                                                       .ForeColor = Color.Yellow}

#End Region

#Region "General/Footer Zone controls defaults"

            ' Close is the only footer button given a Name and the only one left without a
            ' security group or an IsDataAction setting.
            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' Save and Delete are flagged as data actions and both belong to the "TDO Submissions"
            ' group, the same group every field below uses.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Shorter than the footer buttons (23 rather than 29, matching the input controls) and
            ' explicitly not a data action.
            Main_EditAddressButton = New Button With {.Caption = ">>", .Name = "EditAddress", .Height = 23, .IsDataAction = False}
            Main_EditAddressButton.ControlPermissions.SecurityGroup = "TDO Submissions"

#End Region

#Region "Screen Controls Defaults:TaxSelfEmployment"

            ' Each field follows the same steps: create the control with its Name and limits, set
            ' its SecurityGroup and DesignPermissionType, then create its caption label in the
            ' same group with no permission type of its own.
            BusinessActivityAreaIDComboBox = New ComboBox With {.Name = "BusinessActivityAreaIDComboBox", .Height = 23}
            BusinessActivityAreaIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            BusinessActivityAreaIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Required
            BusinessActivityAreaIDComboBox_Label = New Label() With {.Caption = "IRS Business Activity Area:"}
            BusinessActivityAreaIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Each control created with IsRequired = True has a caption ending in " *"; a new
            ' required field should follow the same convention so the label matches the check.
            BusinessNameTextBox = New NonMaskedTextBox With {.Name = "BusinessNameTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
            BusinessNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            BusinessNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Required
            BusinessNameTextBox_Label = New Label() With {.Caption = "Business Name: *"}
            BusinessNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Format "n0" shows a whole number with group separators and no decimals, so in an
            ' en-US culture 1500 shows as "1,500"; values are limited to 0 through 2000000000.
            BusinessSqFtTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "BusinessSqFtTextBox", .MinValue = 0, .MaxValue = 2000000000, .MaxLength = 9, .FormatString = "n0", .Height = 23}
            BusinessSqFtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            BusinessSqFtTextBox.ControlPermissions.DesignPermissionType = PermissionType.Required
            BusinessSqFtTextBox_Label = New Label() With {.Caption = "Business Sq Ft:"}
            BusinessSqFtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ExpenseYNAnswerIDComboBox = New ComboBox With {.Name = "ExpenseYNAnswerIDComboBox", .IsRequired = True, .Height = 23}
            ExpenseYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ExpenseYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Required
            ExpenseYNAnswerIDComboBox_Label = New Label() With {.Caption = "Associated Expenses?: *"}
            ExpenseYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Same limits and format as the business area field above.
            HomeSqFtTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "HomeSqFtTextBox", .MinValue = 0, .MaxValue = 2000000000, .MaxLength = 9, .FormatString = "n0", .Height = 23}
            HomeSqFtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            HomeSqFtTextBox.ControlPermissions.DesignPermissionType = PermissionType.Required
            HomeSqFtTextBox_Label = New Label() With {.Caption = "Home Sq Ft:"}
            HomeSqFtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Required, with values from 0 up to 100000000000 and format "n2", so 1234.5 shows as
            ' "1,234.50" in an en-US culture; right alignment lines up the decimal places.
            IncomeTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "IncomeTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .TextAlignment = HorizontalAlignment.Right, .Height = 23}
            IncomeTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            IncomeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Required
            IncomeTextBox_Label = New Label() With {.Caption = "Income: *"}
            IncomeTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Multi-line with a 250000-character limit. DesignPermissionType and IsRequired are
            ' set on their own, so this field gets the Required permission type while IsRequired
            ' stays unset.
            NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
            NotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Required
            NotesTextBox_Label = New Label() With {.Caption = "Notes:"}
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            OtherBusinessActivityNameTextBox = New NonMaskedTextBox With {.Name = "OtherBusinessActivityNameTextBox", .MaxLength = 255, .Height = 23}
            OtherBusinessActivityNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            OtherBusinessActivityNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Required
            OtherBusinessActivityNameTextBox_Label = New Label() With {.Caption = "Business Activity (legacy):"}
            OtherBusinessActivityNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Read-only, with no MinValue, MaxValue or MaxLength, so it only shows a value
            ' supplied by other code.
            PriorYearIncomeUSDTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "PriorYearIncomeUSDTextBox", .FormatString = "n2", .Height = 23}
            PriorYearIncomeUSDTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            PriorYearIncomeUSDTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            PriorYearIncomeUSDTextBox_Label = New Label() With {.Caption = "Prior Year Income (USD):"}
            PriorYearIncomeUSDTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Format "dd MMM yyyy" shows a two-digit day, an abbreviated month name and a
            ' four-digit year.
            StartDateDatePicker = New DatePicker With {.Name = "StartDateDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
            StartDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            StartDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Required
            StartDateDatePicker_Label = New Label() With {.Caption = "Date Started or Incorporated:"}
            StartDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' One of the four fields created with IsRequired = True.
            TSJTypeIDComboBox = New ComboBox With {.Name = "TSJTypeIDComboBox", .IsRequired = True, .Height = 23}
            TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Required
            TSJTypeIDComboBox_Label = New Label() With {.Caption = "Business Proprietor: *"}
            TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            UsedHomeYNAnswerIDComboBox = New ComboBox With {.Name = "UsedHomeYNAnswerIDComboBox", .Height = 23}
            UsedHomeYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            UsedHomeYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Required
            UsedHomeYNAnswerIDComboBox_Label = New Label() With {.Caption = "Used Home?:"}
            UsedHomeYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

#End Region

#Region "User Controls Defaults:"
            ' These controls do not map to columns of the table region above, but they are set up
            ' the same way.
            BusinessActivityIDComboBox = New ComboBox With {.Name = "BusinessActivityIDComboBox", .Height = 23}
            BusinessActivityIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            BusinessActivityIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Required
            BusinessActivityIDComboBox_Label = New Label() With {.Caption = "IRS Business Activity:"}
            BusinessActivityIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Read-only and created with no caption label, unlike every other input here.
            CurrencyCodeTextBox = New NonMaskedTextBox With {.Name = "CurrencyCodeTextBox", .Height = 23}
            CurrencyCodeTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CurrencyCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly

            ' Multi-line and read-only; its caption carries a "*" even though the control is not
            ' created with IsRequired.
            FullAddressTextBox = New NonMaskedTextBox With {.Name = "FullAddressTextBox", .IsMultiLine = True, .Height = 23}
            FullAddressTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            FullAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            FullAddressTextBox_Label = New Label() With {.Caption = "Business Address *:"}
            FullAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
#End Region

        End Sub

    End Class

End Namespace
