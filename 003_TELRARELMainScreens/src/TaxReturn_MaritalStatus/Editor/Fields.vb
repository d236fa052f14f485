' Builds and holds the controls and state values for a tax return's marital status editor. These
' are the header labels, the save, close and clear buttons, and a caption label paired with an
' input for each spouse detail. The constructor does all of the work. It gives each control its
' height, and where relevant its length limit or date range. It puts the save and clear buttons
' and every editor label and input under the "TDO Submissions" security group, and marks each
' editor input with PermissionType.Add. The nullable editor values start as Nothing and are
' neither set nor read by this class, so callers fill them in and interpret them.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Helpers.StyleHelper
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Interfaces
Imports TELRAREL.Main.Screens.TaxReturn_MaritalStatus.Editor
Imports TELRAREL.Common
Imports TELRAREL.Common.Objects.Fields.DataActionFields

Namespace TaxReturn_MaritalStatus.Editor

    ''' <summary>
    ''' Only the three header labels carry Implements clauses, so code holding an IFields reaches
    ''' just those labels; the buttons, editor controls and state values are visible only through
    ''' this concrete class.
    ''' </summary>
    Public Class Fields
        Implements IFields

#Region " Fields - Non Editor Fields & Properties"
        ''' <summary>
        ''' Assigned once by the constructor and ReadOnly afterwards, so the same Configuration
        ''' instance stays with this object for its whole lifetime and cannot be swapped later.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Created in the constructor with a fixed caption, so the title text is the same whatever
        ''' record the editor shows.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

        ''' <summary>
        ''' Created without a caption, so it shows nothing until a caller assigns text.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

        ''' <summary>
        ''' This is the only header label the constructor does not create, so it is Nothing until a
        ''' caller assigns a Label; code using it through IFields has to allow for that.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Declared nullable but given a fixed initial value, so it is Nothing only if a caller
        ''' clears it explicitly.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4817

        ''' <summary>
        ''' Save and Close are both created 29 high with DefaultTabStop False, taller than the 23
        ''' used for the clear button and every editor input.
        ''' </summary>
        Public Property MainSaveButton As Button

        Public Property MainCancelButton As Button

        ''' <summary>
        ''' Shares Save's security group but is created with IsDataAction False and the standard
        ''' height of 23.
        ''' </summary>
        Public Property Main_ClearProformaSpouseInfoButton As Button

#End Region

#Region " Fields - Editor Fields & Properties"

        ''' <summary>
        ''' Every value in this region starts as Nothing. Being nullable, each one can tell "not yet
        ''' set" apart from False or zero, so a check such as If HasProformaData = True must treat
        ''' Nothing as a third case rather than as False.
        ''' </summary>
        Public Property ClientID As Integer? = Nothing

        Public Property HasPrevYearMaritalStatusData As Boolean? = Nothing

        Public Property HasProformaData As Boolean? = Nothing

        Public Property IsNotValidNationality As Boolean? = Nothing

        Public Property IsPlaceholderSpouseSocialSecurityNo As Boolean? = Nothing

        Public Property IsProformaMaritalStatus As Boolean? = Nothing

        ''' <summary>
        ''' Typed as an Integer ID like InclSpouseYNAnswerIDComboBox rather than as a Boolean, so it
        ''' holds whatever answer ID the caller stores, not a plain yes/no.
        ''' </summary>
        Public Property PrevInclSpouseYNAnswerID As Integer? = Nothing

        Public Property PrevIsProformaMaritalStatus As Boolean? = Nothing

        Public Property TaxReturnID As Integer? = Nothing

        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

        ''' <summary>
        ''' Like the rest of this region it is never assigned inside the class, so it stays Nothing
        ''' until a caller loads it.
        ''' </summary>
        Public Property VersionNo As Integer? = Nothing

#End Region

#Region " Fields - Main Editor Fields & Properties "

        ''' <summary>
        ''' Each input in this region has a Label whose property name is the input's name plus
        ''' _Label. The constructor builds each pair together, input first, but sets Name only on
        ''' the input.
        ''' </summary>
        Public Property CompositeSpouseSocialSecurityNoTextBox_Label As Label

        ''' <summary>
        ''' The limit of 11 fits a number typed with dashes: 123-45-6789 is nine digits plus two
        ''' dashes.
        ''' </summary>
        Public Property CompositeSpouseSocialSecurityNoTextBox As NonMaskedTextBox

        Public Property InclSpouseYNAnswerIDComboBox_Label As Label

        ''' <summary>
        ''' The constructor gives the combo boxes only a name, height and permissions; no items or
        ''' data source are assigned in this class.
        ''' </summary>
        Public Property InclSpouseYNAnswerIDComboBox As ComboBox

        Public Property MaritalStatusIDComboBox_Label As Label

        Public Property MaritalStatusIDComboBox As ComboBox

        Public Property MaritalStatusTextTextBox_Label As Label

        ''' <summary>
        ''' At 255 characters this is the longest of the text-box limits set in the constructor.
        ''' </summary>
        Public Property MaritalStatusTextTextBox As NonMaskedTextBox

        Public Property SpouseAmericanOrGreenCardYNAnswerIDComboBox_Label As Label

        Public Property SpouseAmericanOrGreenCardYNAnswerIDComboBox As ComboBox

        Public Property SpouseBirthDateDatePicker_Label As Label

        ''' <summary>
        ''' All five date pickers get the same range and the same display format in the constructor.
        ''' </summary>
        Public Property SpouseBirthDateDatePicker As DatePicker

        Public Property SpouseDeductionIDComboBox_Label As Label

        Public Property SpouseDeductionIDComboBox As ComboBox

        Public Property SpouseEmailAddressTextBox_Label As Label

        ''' <summary>
        ''' Capped at 50 characters, the same cap as the visa type text box.
        ''' </summary>
        Public Property SpouseEmailAddressTextBox As NonMaskedTextBox

        Public Property SpouseFirstNameTextBox_Label As Label

        ''' <summary>
        ''' The first, middle and last name boxes all share a 25-character limit.
        ''' </summary>
        Public Property SpouseFirstNameTextBox As NonMaskedTextBox

        Public Property SpouseForeignIncomeYNAnswerIDComboBox_Label As Label

        Public Property SpouseForeignIncomeYNAnswerIDComboBox As ComboBox

        Public Property SpouseGreenCardYNAnswerIDComboBox_Label As Label

        Public Property SpouseGreenCardYNAnswerIDComboBox As ComboBox

        Public Property SpouseLastNameTextBox_Label As Label

        Public Property SpouseLastNameTextBox As NonMaskedTextBox

        Public Property SpouseLivedUSEndDateDatePicker_Label As Label

        Public Property SpouseLivedUSEndDateDatePicker As DatePicker

        Public Property SpouseLivedUSStartDateDatePicker_Label As Label

        Public Property SpouseLivedUSStartDateDatePicker As DatePicker

        Public Property SpouseLivedUSYNAnswerIDComboBox_Label As Label

        Public Property SpouseLivedUSYNAnswerIDComboBox As ComboBox

        Public Property SpouseLivedWithEndDateDatePicker_Label As Label

        Public Property SpouseLivedWithEndDateDatePicker As DatePicker

        Public Property SpouseLivedWithIDComboBox_Label As Label

        Public Property SpouseLivedWithIDComboBox As ComboBox

        Public Property SpouseLivedWithStartDateDatePicker_Label As Label

        Public Property SpouseLivedWithStartDateDatePicker As DatePicker

        Public Property SpouseMiddleNameTextBox_Label As Label

        Public Property SpouseMiddleNameTextBox As NonMaskedTextBox

        Public Property SpouseNationalityCountry1IDComboBox_Label As Label

        ''' <summary>
        ''' The three nationality combo boxes are built identically and differ only in their name
        ''' and caption number.
        ''' </summary>
        Public Property SpouseNationalityCountry1IDComboBox As ComboBox

        Public Property SpouseNationalityCountry2IDComboBox_Label As Label

        Public Property SpouseNationalityCountry2IDComboBox As ComboBox

        Public Property SpouseNationalityCountry3IDComboBox_Label As Label

        Public Property SpouseNationalityCountry3IDComboBox As ComboBox

        Public Property SpouseNationalityTypeIDComboBox_Label As Label

        Public Property SpouseNationalityTypeIDComboBox As ComboBox

        Public Property SpouseOccupationTextBox_Label As Label

        ''' <summary>
        ''' Capped at 23 characters, two fewer than the name boxes.
        ''' </summary>
        Public Property SpouseOccupationTextBox As NonMaskedTextBox

        Public Property SpouseVisaTypeIDComboBox_Label As Label

        Public Property SpouseVisaTypeIDComboBox As ComboBox

        Public Property SpouseVisaTypeTextTextBox_Label As Label

        ''' <summary>
        ''' The last input the constructor builds; its 50-character limit matches the email box.
        ''' </summary>
        Public Property SpouseVisaTypeTextTextBox As NonMaskedTextBox

#End Region

#Region " Constructor "

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="configuration">Configuration Object</param>
        ''' <remarks></remarks>
        Public Sub New(configuration As Configuration)
            ' Builds every control before returning, so afterwards each control property except
            ' HeaderPanelUserInfoLabel is non-null. Each control is created before its
            ' ControlPermissions is assigned, because setting a member through a Nothing reference
            ' would throw a NullReferenceException.
            _cfg = configuration
            ' The title uses GetFont(14) and white text against the subtitle's GetFont(12) and
            ' yellow text, so the two header lines are styled apart.
            Me.HeaderPanelTitleLabel = New Label With {.Font = GetFont(14), .ForeColor = Color.White, .Caption = "Marital Status"}
            Me.HeaderPanelSubTitleLabel = New Label With {.Font = GetFont(12), .ForeColor = Color.Yellow}
            ' The ampersand in each caption marks the access-key letter, giving C for Close, S for
            ' Save and L for the clear button, so the three do not collide. Close is the only
            ' button named here without an editor-style name, and it is the only one given no
            ' security group.
            Me.MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' Save is the one button marked IsDataAction True, and it is left without a Name.
            Me.MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}


            ' This group is assigned after the object initializer, because ControlPermissions is
            ' reached through the new instance and is not set inside the With block.
            Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            Me.Main_ClearProformaSpouseInfoButton = New Button() With {
                .Caption = "C&lear Proforma Spouse Info",
                .Name = "ClearProformaSpouseInfo",
                .Height = 23,
                .IsDataAction = False
            }
            ' Given the same group as Save, so both buttons fall under one permission setting.
            Main_ClearProformaSpouseInfoButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            'Main Form Controls
            CompositeSpouseSocialSecurityNoTextBox = New NonMaskedTextBox With {
                .Name = "CompositeSpouseSocialSecurityNoTextBox",
                .Height = 23,
                .MaxLength = 11
            }
            ' Each editor input gets two settings, the shared security group and
            ' PermissionType.Add as its design permission. Its caption label gets only the group.
            CompositeSpouseSocialSecurityNoTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CompositeSpouseSocialSecurityNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            CompositeSpouseSocialSecurityNoTextBox_Label = New Label With {.Caption = "Spouse Social Security No:"}
            CompositeSpouseSocialSecurityNoTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The Name string repeats the property name exactly; the same holds for every editor
            ' input built below.
            InclSpouseYNAnswerIDComboBox = New ComboBox With {.Name = "InclSpouseYNAnswerIDComboBox", .Height = 23}
            InclSpouseYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            InclSpouseYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            InclSpouseYNAnswerIDComboBox_Label = New Label With {.Caption = "Incl Spouse on Tax Return?:"}
            InclSpouseYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Built with the same three steps as the other combo boxes: create with name and
            ' height, set the group, then set the design permission.
            MaritalStatusIDComboBox = New ComboBox With {.Name = "MaritalStatusIDComboBox", .Height = 23}
            MaritalStatusIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            MaritalStatusIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            MaritalStatusIDComboBox_Label = New Label With {.Caption = "Marital Status:"}
            MaritalStatusIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The MaxLength here matches the 255 limit noted on the property.
            MaritalStatusTextTextBox = New NonMaskedTextBox With {.Name = "MaritalStatusTextTextBox", .Height = 23, .MaxLength = 255}
            MaritalStatusTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            MaritalStatusTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            MaritalStatusTextTextBox_Label = New Label With {.Caption = "Other Marital Status:"}
            MaritalStatusTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The pattern is the same as the other yes/no combo boxes; only the name and caption
            ' differ.
            SpouseAmericanOrGreenCardYNAnswerIDComboBox = New ComboBox With {.Name = "SpouseAmericanOrGreenCardYNAnswerIDComboBox", .Height = 23}
            SpouseAmericanOrGreenCardYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseAmericanOrGreenCardYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseAmericanOrGreenCardYNAnswerIDComboBox_Label = New Label With {.Caption = "Spouse American or GCH?:"}
            SpouseAmericanOrGreenCardYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' MinValue and MaxValue are given as strings. Both day and month are 01, so each reads
            ' as 1 January whether the current culture puts the day or the month first. The format
            ' dd MMM yyyy shows a date such as 05 Mar 1980 under an English culture.
            SpouseBirthDateDatePicker = New DatePicker With {.Name = "SpouseBirthDateDatePicker", .Height = 23, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy"}
            SpouseBirthDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseBirthDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseBirthDateDatePicker_Label = New Label With {.Caption = "Spouse Date of Birth:"}
            SpouseBirthDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Like the other combo boxes, no list of choices is attached here.
            SpouseDeductionIDComboBox = New ComboBox With {.Name = "SpouseDeductionIDComboBox", .Height = 23}
            SpouseDeductionIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseDeductionIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseDeductionIDComboBox_Label = New Label With {.Caption = "Spouse Deductions Claimed?:"}
            SpouseDeductionIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Capped at 50 characters; no address format is checked in this class.
            SpouseEmailAddressTextBox = New NonMaskedTextBox With {.Name = "SpouseEmailAddressTextBox", .Height = 23, .MaxLength = 50}
            SpouseEmailAddressTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseEmailAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseEmailAddressTextBox_Label = New Label With {.Caption = "Spouse Email Address:"}
            SpouseEmailAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The 25-character limit is shared with the middle and last name boxes built below.
            SpouseFirstNameTextBox = New NonMaskedTextBox With {.Name = "SpouseFirstNameTextBox", .Height = 23, .MaxLength = 25}
            SpouseFirstNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseFirstNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseFirstNameTextBox_Label = New Label With {.Caption = "Spouse First Name:"}
            SpouseFirstNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseForeignIncomeYNAnswerIDComboBox = New ComboBox With {.Name = "SpouseForeignIncomeYNAnswerIDComboBox", .Height = 23}
            SpouseForeignIncomeYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseForeignIncomeYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseForeignIncomeYNAnswerIDComboBox_Label = New Label With {.Caption = "Spouse Foreign Earnt Income?:"}
            SpouseForeignIncomeYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' This is a separate control from the combined American-or-green-card question above,
            ' so the two answers are stored and permissioned independently.
            SpouseGreenCardYNAnswerIDComboBox = New ComboBox With {.Name = "SpouseGreenCardYNAnswerIDComboBox", .Height = 23}
            SpouseGreenCardYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseGreenCardYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseGreenCardYNAnswerIDComboBox_Label = New Label With {.Caption = "Spouse Green Card Holder?:"}
            SpouseGreenCardYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseLastNameTextBox = New NonMaskedTextBox With {.Name = "SpouseLastNameTextBox", .Height = 23, .MaxLength = 25}
            SpouseLastNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseLastNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseLastNameTextBox_Label = New Label With {.Caption = "Spouse Last Name:"}
            SpouseLastNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Uses the same range and format as the birth date picker; none of the pickers has an
            ' ordering between start and end set here.
            SpouseLivedUSEndDateDatePicker = New DatePicker With {.Name = "SpouseLivedUSEndDateDatePicker", .Height = 23, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy"}
            SpouseLivedUSEndDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseLivedUSEndDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseLivedUSEndDateDatePicker_Label = New Label With {.Caption = "Spouse Lived US End Date:"}
            SpouseLivedUSEndDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The start picker is built after the end picker, which has no effect because creation
            ' order sets no link between them.
            SpouseLivedUSStartDateDatePicker = New DatePicker With {.Name = "SpouseLivedUSStartDateDatePicker", .Height = 23, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy"}
            SpouseLivedUSStartDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseLivedUSStartDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseLivedUSStartDateDatePicker_Label = New Label With {.Caption = "Spouse Lived US Start Date:"}
            SpouseLivedUSStartDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Built with the same name, height and permission pattern as every other yes/no combo
            ' box.
            SpouseLivedUSYNAnswerIDComboBox = New ComboBox With {.Name = "SpouseLivedUSYNAnswerIDComboBox", .Height = 23}
            SpouseLivedUSYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseLivedUSYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseLivedUSYNAnswerIDComboBox_Label = New Label With {.Caption = "Spouse Lived US?:"}
            SpouseLivedUSYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The lived-with dates use the same range and format as the other four pickers.
            SpouseLivedWithEndDateDatePicker = New DatePicker With {.Name = "SpouseLivedWithEndDateDatePicker", .Height = 23, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy"}
            SpouseLivedWithEndDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseLivedWithEndDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseLivedWithEndDateDatePicker_Label = New Label With {.Caption = "Spouse Lived With End Date:"}
            SpouseLivedWithEndDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The lived-with answer is a plain ID combo box, built the same way as the others.
            SpouseLivedWithIDComboBox = New ComboBox With {.Name = "SpouseLivedWithIDComboBox", .Height = 23}
            SpouseLivedWithIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseLivedWithIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseLivedWithIDComboBox_Label = New Label With {.Caption = "Spouse Lived With?:"}
            SpouseLivedWithIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseLivedWithStartDateDatePicker = New DatePicker With {.Name = "SpouseLivedWithStartDateDatePicker", .Height = 23, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy"}
            SpouseLivedWithStartDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseLivedWithStartDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseLivedWithStartDateDatePicker_Label = New Label With {.Caption = "Spouse Lived With Start Date:"}
            SpouseLivedWithStartDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Shares the 25-character limit with the first and last name boxes.
            SpouseMiddleNameTextBox = New NonMaskedTextBox With {.Name = "SpouseMiddleNameTextBox", .Height = 23, .MaxLength = 25}
            SpouseMiddleNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseMiddleNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseMiddleNameTextBox_Label = New Label With {.Caption = "Spouse Middle Name:"}
            SpouseMiddleNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Country 1 is built first; Country 2 and 3 repeat the same steps with their own names
            ' and captions.
            SpouseNationalityCountry1IDComboBox = New ComboBox With {.Name = "SpouseNationalityCountry1IDComboBox", .Height = 23}
            SpouseNationalityCountry1IDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseNationalityCountry1IDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseNationalityCountry1IDComboBox_Label = New Label With {.Caption = "Spouse Nationality 1:"}
            SpouseNationalityCountry1IDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseNationalityCountry2IDComboBox = New ComboBox With {.Name = "SpouseNationalityCountry2IDComboBox", .Height = 23}
            SpouseNationalityCountry2IDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseNationalityCountry2IDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseNationalityCountry2IDComboBox_Label = New Label With {.Caption = "Spouse Nationality 2:"}
            SpouseNationalityCountry2IDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseNationalityCountry3IDComboBox = New ComboBox With {.Name = "SpouseNationalityCountry3IDComboBox", .Height = 23}
            SpouseNationalityCountry3IDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseNationalityCountry3IDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseNationalityCountry3IDComboBox_Label = New Label With {.Caption = "Spouse Nationality 3:"}
            SpouseNationalityCountry3IDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The nationality type is a separate combo box from the three country boxes and is
            ' permissioned the same way.
            SpouseNationalityTypeIDComboBox = New ComboBox With {.Name = "SpouseNationalityTypeIDComboBox", .Height = 23}
            SpouseNationalityTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseNationalityTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseNationalityTypeIDComboBox_Label = New Label With {.Caption = "Spouse Nationality Type:"}
            SpouseNationalityTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Capped at 23 characters, two below the 25 used for the name boxes.
            SpouseOccupationTextBox = New NonMaskedTextBox With {.Name = "SpouseOccupationTextBox", .Height = 23, .MaxLength = 23}
            SpouseOccupationTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseOccupationTextBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseOccupationTextBox_Label = New Label With {.Caption = "Spouse Occupation:"}
            SpouseOccupationTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Paired with the visa text box below, which has its own 50-character free-text limit.
            SpouseVisaTypeIDComboBox = New ComboBox With {.Name = "SpouseVisaTypeIDComboBox", .Height = 23}
            SpouseVisaTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseVisaTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseVisaTypeIDComboBox_Label = New Label With {.Caption = "Spouse Visa Type:"}
            SpouseVisaTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The last input built, so after this pair every editor control and label in the class
            ' has been created.
            SpouseVisaTypeTextTextBox = New NonMaskedTextBox With {.Name = "SpouseVisaTypeTextTextBox", .Height = 23, .MaxLength = 50}
            SpouseVisaTypeTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SpouseVisaTypeTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Add
            SpouseVisaTypeTextTextBox_Label = New Label With {.Caption = "Other Visa Type:"}
            ' This final label closes the pattern: every caption label created in the constructor
            ' receives only the security group and no design permission type.
            SpouseVisaTypeTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        End Sub
#End Region

    End Class
End Namespace
