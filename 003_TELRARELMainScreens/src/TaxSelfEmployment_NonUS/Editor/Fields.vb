Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace TaxSelfEmployment_NonUS.Editor
    ''' <summary>
    ''' Holds the control definitions for the non-US self-employment editor and exposes them through
    ''' IFields. Record keys and state flags below are plain properties outside IFields.
    ''' </summary>
    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Assigned once in the constructor and ReadOnly after that.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Nullable and settable, so the default can be replaced per instance.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4932

        ''' <summary>
        ''' Of the control properties, only the three header labels carry Implements clauses, so
        ''' code that holds this object as IFields reaches the header but none of the buttons or
        ''' data controls declared below.
        ''' </summary>
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        ''' <summary>
        ''' New builds this with GetFont(12, False, False) and yellow text, where the title uses
        ''' GetFont(14, False, False) and white, so the two header lines differ in both font
        ''' argument and colour.
        ''' </summary>
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' New never assigns this label, so unlike the title and subtitle it stays Nothing until
        ''' some caller sets it; code reading it through IFields has to allow for Nothing.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        ''' <summary>
        ''' Shares IsDataAction True, Height 29, DefaultTabStop False and the security group with
        ''' MainDeleteButton; MainCancelButton shares only the height and tab setting.
        ''' </summary>
        Public Property MainSaveButton As Button
        ''' <summary>
        ''' Of the three save-panel buttons only this one receives a Name in New, "CancelButton";
        ''' Save and Delete are left without one.
        ''' </summary>
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button
        ''' <summary>
        ''' New gives it the Name "EditAddress" and the caption "&gt;&gt;", and it is the only
        ''' button there whose IsDataAction is set explicitly to False.
        ''' </summary>
        Public Property Main_EditAddressButton As Button
        ''' <summary>
        ''' Like TaxReturnID and TaxSelfEmploymentID, this key starts as Nothing and New never
        ''' assigns it, so Nothing rather than 0 is the state before a record is attached.
        ''' </summary>
        Public Property AddressID As Integer? = Nothing
        ''' <summary>
        ''' HasNoProformaData and HasProformaData are stored independently; this class does not keep
        ''' one the opposite of the other. All the flags here start as Nothing, which means not yet
        ''' set and is distinct from False.
        ''' </summary>
        Public Property HasNoProformaData As Boolean? = Nothing
        Public Property HasProformaData As Boolean? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property TaxSelfEmploymentID As Integer? = Nothing
        ''' <summary>
        ''' Its name ends in IsNo while LocalTax_IsYes and UsedHome_IsYes end in IsYes; nothing in
        ''' this class links any of these three flags to LocalTaxYNAnswerIDComboBox,
        ''' UsedHomeYNAnswerIDComboBox or any other control, so they change only when set directly.
        ''' </summary>
        Public Property InclSpouse_IsNo As Boolean? = Nothing
        Public Property IsVersion2OrGreater As Boolean? = Nothing
        ''' <summary>
        ''' IsVersion2OrGreater, IsVersion3OrLess and IsVersion4OrGreater are separate settable
        ''' flags. Nothing in this class derives them from VersionNo, so whoever sets VersionNo has
        ''' to set these to match.
        ''' </summary>
        Public Property IsVersion3OrLess As Boolean? = Nothing
        Public Property IsVersion4OrGreater As Boolean? = Nothing
        Public Property LocalTax_IsYes As Boolean? = Nothing
        Public Property UsedHome_IsYes As Boolean? = Nothing
        ''' <summary>
        ''' A plain Integer? auto-property with no setter logic, so assigning it checks no range and
        ''' updates none of the IsVersion flags above.
        ''' </summary>
        Public Property VersionNo As Integer? = Nothing

        ''' <summary>
        ''' Each data control below is paired with a property of the same name plus _Label; New
        ''' fills both, and since these are settable auto-properties a caller can later replace
        ''' either one without the other.
        ''' </summary>
        Public Property BusinessActivityAreaIDComboBox_Label As Label
        Public Property BusinessActivityAreaIDComboBox As ComboBox
        Public Property BusinessNameTextBox_Label As Label
        ''' <summary>
        ''' NonMaskedTextBox is used for exactly five controls: BusinessName, Notes,
        ''' OtherBusinessActivityName, CurrencyCode and FullAddress; every numeric field uses
        ''' MaskedNumericTextBox(Of T) instead.
        ''' </summary>
        Public Property BusinessNameTextBox As NonMaskedTextBox
        Public Property BusinessSqFtTextBox_Label As Label
        ''' <summary>
        ''' HomeSqFtTextBox is the only other Of Integer box; all seven remaining numeric boxes are
        ''' Of Decimal, so they can hold fractional amounts and rates.
        ''' </summary>
        Public Property BusinessSqFtTextBox As MaskedNumericTextBox(Of Integer)
        ''' <summary>
        ''' Required, yet this class gives it no label property; CurrencyCodeTextBox likewise has
        ''' none.
        ''' </summary>
        Public Property CurrencyIDComboBox As ComboBox
        ''' <summary>
        ''' Two exchange-rate boxes are declared with matching types, and New gives both labels the
        ''' same caption, so only the property each is stored in tells them apart.
        ''' </summary>
        Public Property ExchangeRateTextBox_Label As Label
        Public Property ExchangeRateTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property ExchangeRate1TextBox_Label As Label
        Public Property ExchangeRate1TextBox As MaskedNumericTextBox(Of Decimal)
        ''' <summary>
        ''' One of five controls New marks IsRequired: BusinessName, CurrencyID, ExpenseYN, Income
        ''' and TSJType.
        ''' </summary>
        Public Property ExpenseYNAnswerIDComboBox_Label As Label
        Public Property ExpenseYNAnswerIDComboBox As ComboBox
        Public Property HomeSqFtTextBox_Label As Label
        Public Property HomeSqFtTextBox As MaskedNumericTextBox(Of Integer)
        ''' <summary>
        ''' No code here fills USDIncomeTextBox or USDLocalTaxTextBox from these amounts and the
        ''' exchange-rate boxes; this class only creates and configures each box.
        ''' </summary>
        Public Property IncomeTextBox_Label As Label
        Public Property IncomeTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property LocalTaxTextBox_Label As Label
        Public Property LocalTaxTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property LocalTaxYNAnswerIDComboBox_Label As Label
        Public Property LocalTaxYNAnswerIDComboBox As ComboBox
        Public Property NotesTextBox_Label As Label
        Public Property NotesTextBox As NonMaskedTextBox
        Public Property OtherBusinessActivityNameTextBox_Label As Label
        Public Property OtherBusinessActivityNameTextBox As NonMaskedTextBox
        Public Property PriorYearIncomeUSDTextBox_Label As Label
        Public Property PriorYearIncomeUSDTextBox As MaskedNumericTextBox(Of Decimal)
        ''' <summary>
        ''' The only date control in the editor; its bounds and display format are fixed in New.
        ''' </summary>
        Public Property StartDateDatePicker_Label As Label
        Public Property StartDateDatePicker As DatePicker
        Public Property TSJTypeIDComboBox_Label As Label
        Public Property TSJTypeIDComboBox As ComboBox
        Public Property USDIncomeTextBox_Label As Label
        Public Property USDIncomeTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property USDLocalTaxTextBox_Label As Label
        Public Property USDLocalTaxTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property UsedHomeYNAnswerIDComboBox_Label As Label
        Public Property UsedHomeYNAnswerIDComboBox As ComboBox
        ''' <summary>
        ''' New adds no items to this or any other combo box, so every list starts empty and no list
        ''' is filtered by another, such as this one by BusinessActivityAreaIDComboBox.
        ''' </summary>
        Public Property BusinessActivityIDComboBox_Label As Label
        Public Property BusinessActivityIDComboBox As ComboBox
        Public Property CurrencyCodeTextBox As NonMaskedTextBox
        Public Property FullAddressTextBox_Label As Label
        Public Property FullAddressTextBox As NonMaskedTextBox

        ''' <summary>
        ''' Builds every control with its defaults and permissions; nothing is bound to data here.
        ''' Every field and label gets the "TDO Submissions" security group. Each data field also
        ''' gets a DesignPermissionType of Edit or Hidden, while labels and buttons get only the
        ''' group.
        ''' </summary>
        Public Sub New(configuration As Configuration)

            ' Initialize configuration
            _cfg = configuration

            ' Default headers
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False),
                                                    .ForeColor = Color.White,
                                                    .Caption = "Non-US Self-Employment Income"}

            ' No Caption is set, so the subtitle stays empty until one is assigned.
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False),
                                                       .ForeColor = Color.Yellow}

            ' Default Save Panel Buttons
            MainCancelButton = New Button With {.Name = "CancelButton",
                                                .Caption = "&Close",
                                                .Height = 29,
                                                .DefaultTabStop = False}

            ' IsDataAction is True for Save and Delete and False for the address button. Close
            ' leaves it at its default.
            MainSaveButton = New Button With {.IsDataAction = True,
                                              .Caption = "&Save",
                                              .Height = 29,
                                              .DefaultTabStop = False}

            ' Save, Delete and the address button are tied to the group. Close is given no
            ' security group.
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The ampersands in "&Close", "&Save" and "&Delete" follow the WinForms convention for
            ' marking an access key, giving C, S and D; keep the marked letters distinct when
            ' captions change.
            MainDeleteButton = New Button With {.IsDataAction = True,
                                                .Caption = "&Delete",
                                                .Height = 29,
                                                .DefaultTabStop = False}

            ' A VB object initializer can set only direct members, not
            ' ControlPermissions.SecurityGroup, so each security group and permission type is set
            ' in its own statement once the instance from the line above exists.
            MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Height 23 matches the input controls, while the save-panel buttons use 29.
            Main_EditAddressButton = New Button With {.Caption = ">>",
                                                      .Name = "EditAddress",
                                                      .Height = 23,
                                                      .IsDataAction = False}

            ' Like the labels, this button gets a SecurityGroup but no DesignPermissionType; only
            ' data controls receive one.
            Main_EditAddressButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ''''''''''''''''''''''''''''
            ' IRS Business Data Section
            ''''''''''''''''''''''''''''
            BusinessActivityAreaIDComboBox = New ComboBox With {.Name = "BusinessActivityAreaIDComboBox",
                                                                .Height = 23}
            BusinessActivityAreaIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' DesignPermissionType is the only per-control permission this class varies: fifteen
            ' data controls get Edit and seven get Hidden, namely both exchange-rate boxes,
            ' PriorYearIncomeUSD, both USD boxes, CurrencyCode and FullAddress.
            BusinessActivityAreaIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ' Labels get a Caption but never a Name, so looking controls up by Name finds only the
            ' inputs and the named buttons.
            BusinessActivityAreaIDComboBox_Label = New Label With {.Caption = "IRS Business Activity Area:"}
            BusinessActivityAreaIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' MaxLength 100 caps the business name, against 255 for OtherBusinessActivityName and
            ' 250,000 for Notes.
            BusinessNameTextBox = New NonMaskedTextBox With {.Name = "BusinessNameTextBox",
                                                             .IsRequired = True,
                                                             .MaxLength = 100,
                                                             .Height = 23}
            BusinessNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            BusinessNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ' The "*" in a caption goes with IsRequired on its control, as for BusinessName,
            ' ExpenseYN, Income and TSJType. Change the caption and the flag together.
            BusinessNameTextBox_Label = New Label With {.Caption = "Business Name: *"}
            BusinessNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' MinValue 0 and MaxValue 2,000,000,000 keep the value inside Integer range, whose
            ' maximum is 2,147,483,647. The Of Integer type also means only whole square feet are
            ' held.
            BusinessSqFtTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "BusinessSqFtTextBox",
                                                                             .MaxLength = 9,
                                                                             .FormatString = "n0",
                                                                             .Height = 23,
                                                                             .MinValue = 0,
                                                                             .MaxValue = 2000000000}
            BusinessSqFtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            BusinessSqFtTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            BusinessSqFtTextBox_Label = New Label With {.Caption = "Business Sq Ft:"}
            BusinessSqFtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Marked IsRequired like the starred fields, but with no label there is no caption on
            ' which to show a "*".
            CurrencyIDComboBox = New ComboBox With {.Name = "CurrencyIDComboBox",
                                                    .IsRequired = True,
                                                    .Height = 23}
            CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CurrencyIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

            ' "n4" keeps four decimal places, so a rate of 1.23456 displays as 1.2346. No MinValue
            ' or MaxValue is set, unlike Income and LocalTax.
            ExchangeRateTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "ExchangeRateTextBox",
                                                                                  .FormatString = "n4",
                                                                             .Height = 23,
                                                                             .TextAlignment = HorizontalAlignment.Right}
            ' Both exchange-rate boxes and their labels are still created and given the security
            ' group although the boxes are Hidden, so none of these properties is Nothing after
            ' New.
            ExchangeRateTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ExchangeRateTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            ' Both exchange-rate labels read "ER:", so the caption alone cannot say which box a
            ' label belongs to; go by the property name.
            ExchangeRateTextBox_Label = New Label With {.Caption = "ER:"}
            ExchangeRateTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Differs from ExchangeRateTextBox only in its Name; a change to format or alignment
            ' made in one block has to be repeated in the other to keep them alike.
            ExchangeRate1TextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "ExchangeRate1TextBox",
                                                                                  .FormatString = "n4",
                                                                              .Height = 23,
                                                                                  .TextAlignment = HorizontalAlignment.Right}
            ExchangeRate1TextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ExchangeRate1TextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            ExchangeRate1TextBox_Label = New Label With {.Caption = "ER:"}
            ExchangeRate1TextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Required and starred, unlike LocalTaxYNAnswerIDComboBox and
            ' UsedHomeYNAnswerIDComboBox, which are neither.
            ExpenseYNAnswerIDComboBox = New ComboBox With {.Name = "ExpenseYNAnswerIDComboBox",
                                                           .IsRequired = True,
                                                           .Height = 23}
            ExpenseYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ExpenseYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit

            ExpenseYNAnswerIDComboBox_Label = New Label With {.Caption = "Associated Expenses?: *"}
            ExpenseYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Same 0 to 2,000,000,000 bounds, "n0" format and MaxLength 9 as BusinessSqFtTextBox,
            ' with the initializers listed in a different order; change the bounds of both
            ' together.
            HomeSqFtTextBox = New MaskedNumericTextBox(Of Integer) With {.Name = "HomeSqFtTextBox",
                                                                         .FormatString = "n0",
                                                                         .MaxLength = 9,
                                                                         .Height = 23,
                                                                         .MinValue = 0,
                                                                         .MaxValue = 2000000000}
            HomeSqFtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            HomeSqFtTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            HomeSqFtTextBox_Label = New Label With {.Caption = "Home Sq Ft:"}
            HomeSqFtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Bounds run from 0 to 100,000,000,000, so a negative income cannot be entered. At the
            ' top value the "n2" text is "100,000,000,000.00", 18 characters, well within
            ' MaxLength 28.
            IncomeTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "IncomeTextBox",
                                                                                       .IsRequired = True,
                                                                                       .FormatString = "n2",
                                                                       .Height = 23,
                                                                                       .MinValue = 0.00,
                                                                                       .MaxValue = 100000000000D,
                                                                                       .MaxLength = 28,
                                                                                       .TextAlignment = HorizontalAlignment.Right}
            IncomeTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            IncomeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ' The "*" here matches IsRequired True on IncomeTextBox, while the unstarred LocalTax
            ' label matches a box left optional.
            IncomeTextBox_Label = New Label With {.Caption = "Income: *"}
            IncomeTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Same 0 to 100,000,000,000 bounds and MaxLength as IncomeTextBox, but not required,
            ' so it may be left empty.
            LocalTaxTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "LocalTaxTextBox",
                                                                                  .FormatString = "n2",
                                                                         .Height = 23,
                                                                                  .MinValue = 0.00,
                                                                                  .MaxValue = 100000000000D,
                                                                                  .MaxLength = 28,
                                                                                  .TextAlignment = HorizontalAlignment.Right}
            LocalTaxTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            LocalTaxTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            LocalTaxTextBox_Label = New Label With {.Caption = "Tax Return Tax Due Amt:"}
            LocalTaxTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Not IsRequired, so its caption carries no "*", unlike ExpenseYNAnswerIDComboBox
            ' built the same way.
            LocalTaxYNAnswerIDComboBox = New ComboBox With {.Name = "LocalTaxYNAnswerIDComboBox",
                                                            .Height = 23}
            LocalTaxYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            LocalTaxYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            LocalTaxYNAnswerIDComboBox_Label = New Label With {.Caption = "Local Tax Paid on Income?:"}
            LocalTaxYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' MaxLength 250,000 allows long free text, and IsMultiLine permits line breaks. Height
            ' 23 starts it at a single row.
            NotesTextBox = New NonMaskedTextBox With {.Name = "NotesTextBox",
                                                      .MaxLength = 250000,
                                                      .IsMultiLine = True,
                                                      .Height = 23}
            NotesTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            NotesTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            NotesTextBox_Label = New Label With {.Caption = "Notes:"}
            NotesTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' MaxLength 255 allows more than BusinessNameTextBox's 100; neither box sets
            ' IsMultiLine, so both stay single-line.
            OtherBusinessActivityNameTextBox = New NonMaskedTextBox With {.Name = "OtherBusinessActivityNameTextBox",
                                                                          .MaxLength = 255,
                                                                          .Height = 23}
            OtherBusinessActivityNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            OtherBusinessActivityNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ' The caption reads "(legacy)", yet the box still gets Edit like the current activity
            ' combo boxes; this class does not hide or lock it.
            OtherBusinessActivityNameTextBox_Label = New Label With {.Caption = "Business Activity (legacy):"}
            OtherBusinessActivityNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' No bounds and no right alignment are set here, unlike the other amount boxes, and it
            ' is Hidden by design.
            PriorYearIncomeUSDTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "PriorYearIncomeUSDTextBox",
                                                                                        .FormatString = "n2",
                                                                                   .Height = 23}
            PriorYearIncomeUSDTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            PriorYearIncomeUSDTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            PriorYearIncomeUSDTextBox_Label = New Label With {.Caption = "Prior Year Income (USD):"}
            PriorYearIncomeUSDTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Both bounds use 01 for day and month, so CDate reads them the same under day-first
            ' and month-first culture settings. The "dd MMM yyyy" format shows the month as a
            ' name, so a displayed date cannot be misread as day/month swapped.
            StartDateDatePicker = New DatePicker With {.Name = "StartDateDatePicker",
                                                       .MinValue = CDate("01/01/1900"),
                                                       .MaxValue = CDate("01/01/2050"),
                                                       .FormatString = "dd MMM yyyy",
                                                       .Height = 23}
            StartDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            StartDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Edit
            ' The label is created after the picker is fully configured, the same order every
            ' control and label pair follows in New.
            StartDateDatePicker_Label = New Label With {.Caption = "Date Started or Incorporated:"}
            StartDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Required, and its label below is starred; the caption text shown to users does not
            ' repeat the property name, so search by property name when tracing it.
            TSJTypeIDComboBox = New ComboBox With {.Name = "TSJTypeIDComboBox",
                                                   .IsRequired = True,
                                                   .Height = 23}
            TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            TSJTypeIDComboBox_Label = New Label With {.Caption = "Business Proprietor: *"}
            TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The USD amount boxes are Hidden and have no MinValue or MaxValue. Only the
            ' source-currency Income and LocalTax boxes are bounded.
            USDIncomeTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "USDIncomeTextBox",
                                                                        .FormatString = "n2",
                                                                        .Height = 23,
                                                                        .TextAlignment = HorizontalAlignment.Right}
            USDIncomeTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            USDIncomeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            ' Both USD labels read "USD:", as both exchange-rate labels read "ER:", so a caption
            ' does not identify its box.
            USDIncomeTextBox_Label = New Label With {.Caption = "USD:"}
            USDIncomeTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Differs from USDIncomeTextBox only in its Name; both are Hidden, unbounded, "n2" and
            ' right-aligned.
            USDLocalTaxTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "USDLocalTaxTextBox",
                                                                             .FormatString = "n2",
                                                                        .Height = 23,
                                                                             .TextAlignment = HorizontalAlignment.Right}
            USDLocalTaxTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            USDLocalTaxTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            USDLocalTaxTextBox_Label = New Label With {.Caption = "USD:"}
            USDLocalTaxTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            UsedHomeYNAnswerIDComboBox = New ComboBox With {.Name = "UsedHomeYNAnswerIDComboBox",
                                                            .Height = 23}
            UsedHomeYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            UsedHomeYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            UsedHomeYNAnswerIDComboBox_Label = New Label With {.Caption = "Used Home?:"}
            UsedHomeYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Like BusinessActivityAreaIDComboBox it is optional and Edit, and no code here ties
            ' its choices to that combo box's value.
            BusinessActivityIDComboBox = New ComboBox With {.Name = "BusinessActivityIDComboBox",
                                                            .Height = 23}
            BusinessActivityIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            BusinessActivityIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
            BusinessActivityIDComboBox_Label = New Label With {.Caption = "IRS Business Activity:"}
            BusinessActivityIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' No MaxLength, IsRequired or FormatString is set, so the control keeps its own
            ' defaults for them; it is Hidden like the other derived-looking boxes.
            CurrencyCodeTextBox = New NonMaskedTextBox With {.Name = "CurrencyCodeTextBox",
                                                             .Height = 23}
            CurrencyCodeTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CurrencyCodeTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

            ' Multi-line and starting at Height 23 like NotesTextBox, but with no MaxLength set,
            ' so the control's default length applies.
            FullAddressTextBox = New NonMaskedTextBox With {.Name = "FullAddressTextBox",
                                                            .IsMultiLine = True,
                                                            .Height = 23}
            FullAddressTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            FullAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden
            ' The "*" sits before the colon here, while the other starred captions end in ": *",
            ' so a text search for ": *" misses this label.
            FullAddressTextBox_Label = New Label With {.Caption = "Business Address *:"}
            FullAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        End Sub

    End Class
End Namespace
