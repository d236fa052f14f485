' Builds and holds the controls for an editor screen that captures one PFIC holding: header
' labels, the Close, Save, Delete and address buttons, and one input control with its caption
' label for each stored value. The constructor does all the work. It creates each control, sets
' its limits and display format, and assigns it to the same permission security group. Input
' controls also get a design permission type, which is Show for all but the address box, which
' gets Enable. The nullable ID and flag properties start as Nothing and are never set here, so the
' code that uses this object must fill them in. Nothing here places the controls on a form or
' wires events.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers

Namespace TaxPFIC.Editor
''' <summary>
''' Only the three header label properties belong to the implemented interface. Code that holds this
''' object through that interface sees the header labels and none of the buttons, inputs or IDs.
''' </summary>
Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Set once in the constructor from its argument and read-only after that, so the object can't
    ''' be given a different configuration later.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' The title label is created in the constructor with a fixed caption. The subtitle label is
    ''' created there with no caption.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Unlike the title and subtitle labels, the constructor never creates this label, so it stays
    ''' Nothing until some caller assigns it.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' The initializer runs before the constructor body, so every new instance starts with this
    ''' fixed value. The type is nullable, so a caller can clear it to Nothing.
    ''' </summary>
    Public Property AppScreenID As Integer? = 5001

    ''' <summary>
    ''' All four button properties have public setters. Replacing one after construction drops the
    ''' caption, height and permission settings the constructor gave the original.
    ''' </summary>
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button
    Public Property Main_EditAddressButton As Button
    ''' <summary>
    ''' These IDs start as Nothing, and nothing in this class assigns them. Nothing means "no value
    ''' yet", which is different from an ID of 0.
    ''' </summary>
    Public Property AddressID As Integer? = Nothing
    Public Property TaxPFICID As Integer? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    ''' <summary>
    ''' Nullable Booleans give three states. Nothing means the flag hasn't been set yet, as opposed
    ''' to an explicit True or False.
    ''' </summary>
    Public Property InclSpouse_IsNo As Boolean? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

    ''' <summary>
    ''' Each input property has a matching _Label property. The constructor creates both together
    ''' and sets the security group on both, so a new field needs the pair and both permission lines
    ''' to match the rest.
    ''' </summary>
    Public Property AccountRefTextBox_Label As Label
    Public Property AccountRefTextBox As NonMaskedTextBox
    Public Property AcquiredDateDatePicker_Label As Label
    Public Property AcquiredDateDatePicker As DatePicker
    Public Property AdditionalNoOfUnitsTextBox_Label As Label
    ''' <summary>
    ''' Decimal keeps amounts and unit counts in base ten, so a value such as 0.1 is stored exactly.
    ''' Double would round it in binary.
    ''' </summary>
    Public Property AdditionalNoOfUnitsTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property AdditionalValueTextBox_Label As Label
    Public Property AdditionalValueTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property AdditionalYNAnswerIDComboBox_Label As Label
    Public Property AdditionalYNAnswerIDComboBox As ComboBox
    Public Property AdditionDateDatePicker_Label As Label
    Public Property AdditionDateDatePicker As DatePicker
    Public Property CountryIDComboBox_Label As Label
    Public Property CountryIDComboBox As ComboBox
    Public Property CurrencyIDComboBox_Label As Label
    Public Property CurrencyIDComboBox As ComboBox
    Public Property DistributionAmtTextBox_Label As Label
    Public Property DistributionAmtTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property DistributionDateDatePicker_Label As Label
    Public Property DistributionDateDatePicker As DatePicker
    Public Property EndDateDatePicker_Label As Label
    Public Property EndDateDatePicker As DatePicker
    Public Property EndOfYearValueTextBox_Label As Label
    Public Property EndOfYearValueTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property FirstYearAcquiredYNAnswerIDComboBox_Label As Label
    Public Property FirstYearAcquiredYNAnswerIDComboBox As ComboBox
    Public Property FirstYearFilingYNAnswerIDComboBox_Label As Label
    Public Property FirstYearFilingYNAnswerIDComboBox As ComboBox
    Public Property FirstYearTradedYNAnswerIDComboBox_Label As Label
    Public Property FirstYearTradedYNAnswerIDComboBox As ComboBox
    Public Property Form8621FiledYNAnswerIDComboBox_Label As Label
    Public Property Form8621FiledYNAnswerIDComboBox As ComboBox
    Public Property MarkToMarketYNAnswerIDComboBox_Label As Label
    Public Property MarkToMarketYNAnswerIDComboBox As ComboBox
    Public Property PastDistributionYear1AmtTextBox_Label As Label
    Public Property PastDistributionYear1AmtTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property PastDistributionYear2AmtTextBox_Label As Label
    Public Property PastDistributionYear2AmtTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property PastDistributionYear3AmtTextBox_Label As Label
    Public Property PastDistributionYear3AmtTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property PFICDescTextBox_Label As Label
    Public Property PFICDescTextBox As NonMaskedTextBox
    Public Property PFICNameTextBox_Label As Label
    Public Property PFICNameTextBox As NonMaskedTextBox
    Public Property QEFForeignPartnershipYNAnswerIDComboBox_Label As Label
    Public Property QEFForeignPartnershipYNAnswerIDComboBox As ComboBox
    Public Property QEFYNAnswerIDComboBox_Label As Label
    Public Property QEFYNAnswerIDComboBox As ComboBox
    Public Property SaleInCapitalGainYNAnswerIDComboBox_Label As Label
    Public Property SaleInCapitalGainYNAnswerIDComboBox As ComboBox
    Public Property SoldYNAnswerIDComboBox_Label As Label
    Public Property SoldYNAnswerIDComboBox As ComboBox
    Public Property StartDateDatePicker_Label As Label
    Public Property StartDateDatePicker As DatePicker
    Public Property StartOfYearNoOfUnitsTextBox_Label As Label
    Public Property StartOfYearNoOfUnitsTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property StartOfYearValueTextBox_Label As Label
    Public Property StartOfYearValueTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property TSJTypeIDComboBox_Label As Label
    Public Property TSJTypeIDComboBox As ComboBox
    Public Property UnreversedIinclusionYNAnswerIDComboBox_Label As Label
    Public Property UnreversedIinclusionYNAnswerIDComboBox As ComboBox
    Public Property FullAddressTextBox_Label As Label
    Public Property FullAddressTextBox As NonMaskedTextBox


    ''' <summary>
    ''' Each field block only creates and sets up its own input and label, so the blocks don't
    ''' depend on each other's order. A new block can go anywhere after the buttons without changing
    ''' the others.
    ''' </summary>
    Public Sub New(configuration As Configuration)
        ' This is the only write to the read-only field. Nothing later in the constructor reads
        ' it.
        _cfg = configuration


        ' The title uses a 14-point regular font in white. The subtitle below uses a 12-point font
        ' in yellow.
        Me.HeaderPanelTitleLabel = New Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, bold:=False, italic:=False), .ForeColor = Color.White, .Caption = "PFIC Information"}
        ' No Caption is given, so the subtitle shows whatever text a caller assigns later.
        Me.HeaderPanelSubTitleLabel = New Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, bold:=False, italic:=False), .ForeColor = Color.Yellow}


        ' Close is the only main button with no security group and no IsDataAction setting, so it
        ' stays outside the permission handling that Save and Delete get.
        Dim CancelButton As New Button() With {.Name = "CancelButton", .Caption = "&Close"}
        CancelButton.Height = 29
        ' DefaultTabStop is False on Close, Save and Delete, so tabbing moves through the input
        ' fields and not these buttons. The edit-address button doesn't set it.
        CancelButton.DefaultTabStop = False
        Me.MainCancelButton = CancelButton

        ' Save and Delete are flagged as data actions and Close is not. Save and Delete have no
        ' Name, while Close and the edit-address button do.
        Dim SaveButton As New Button() With {.IsDataAction = True, .Caption = "&Save"}
        SaveButton.Height = 29
        SaveButton.DefaultTabStop = False
        Me.MainSaveButton = SaveButton
        ' The security group is set through the property after the assignment. The property and
        ' the local hold the same button object, so the order of these two lines doesn't change
        ' the result.
        Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        Dim DeleteButton As New Button() With {.IsDataAction = True, .Caption = "&Delete"}
        DeleteButton.Height = 29
        DeleteButton.DefaultTabStop = False
        Me.MainDeleteButton = DeleteButton
        Me.MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' At height 23 it matches the input rows, not the 29 of the main buttons. IsDataAction is
        ' set to False explicitly, although it still gets the security group.
        Dim EditAddressButton = New Button With {.Caption = ">>", .Name = "EditAddress", .Height = 23, .IsDataAction = False}
        Me.Main_EditAddressButton = EditAddressButton
        Me.Main_EditAddressButton.ControlPermissions.SecurityGroup = "TDO Submissions"



        ' Required, with at most 15 characters. This local has the same name as the property, and
        ' inside the constructor the local hides the property. That is why every following line
        ' uses Me.; without Me. on the next line the property would stay Nothing.
        Dim AccountRefTextBox = New NonMaskedTextBox With {.Name = "AccountRefTextBox", .IsRequired = True, .MaxLength = 15, .Height = 23}
        Me.AccountRefTextBox = AccountRefTextBox
        Me.AccountRefTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' Show is the design permission type for every input control except the address box, which
        ' uses Enable. Labels get only the security group and no design permission type.
        Me.AccountRefTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        ' A caption that ends in " *" marks a required field. Each control created with IsRequired
        ' = True has such a caption, and none of the others do, so keep the two in step when a
        ' field's required state changes.
        Me.AccountRefTextBox_Label = New Label With {.Caption = "PFIC Account Ref: *"}
        Me.AccountRefTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' CDate parses the bound strings using the current culture's date order. The day and month
        ' parts are the same in each string, so the bounds come out the same whether the culture
        ' reads day-first or month-first. The format shows a two-digit day, the culture's short
        ' month name and a four-digit year.
        Dim AcquiredDateDatePicker = New DatePicker With {.Name = "AcquiredDateDatePicker", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
        Me.AcquiredDateDatePicker = AcquiredDateDatePicker
        Me.AcquiredDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.AcquiredDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.AcquiredDateDatePicker_Label = New Label With {.Caption = "Originally Held From:"}
        Me.AcquiredDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' "g" is the .NET general format with no precision, so a unit count shows in full (1234.5
        ' as 1234.5). The start-of-year unit box uses the same format.
        Dim AdditionalNoOfUnitsTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "AdditionalNoOfUnitsTextBox", .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "g", .Height = 23}
        Me.AdditionalNoOfUnitsTextBox = AdditionalNoOfUnitsTextBox
        Me.AdditionalNoOfUnitsTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.AdditionalNoOfUnitsTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.AdditionalNoOfUnitsTextBox_Label = New Label With {.Caption = "Additional No of Units:"}
        Me.AdditionalNoOfUnitsTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' The range runs from 0 to 100000000000, so negative amounts are rejected. With "n2" in a
        ' culture that groups with commas and uses a point for decimals, 1234.5 shows as
        ' "1,234.50". The maximum shows as "100,000,000,000.00", which is 18 characters and fits
        ' inside MaxLength 28.
        Dim AdditionalValueTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "AdditionalValueTextBox", .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
        Me.AdditionalValueTextBox = AdditionalValueTextBox
        Me.AdditionalValueTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.AdditionalValueTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.AdditionalValueTextBox_Label = New Label With {.Caption = "Additional Units Value:"}
        Me.AdditionalValueTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Yes/no combo boxes are created with no items or data source, and nothing in this class
        ' fills them. Of the eleven such boxes, only the first-year-acquired and
        ' previous-year-form ones are required.
        Dim AdditionalYNAnswerIDComboBox = New ComboBox With {.Name = "AdditionalYNAnswerIDComboBox", .Height = 23}
        Me.AdditionalYNAnswerIDComboBox = AdditionalYNAnswerIDComboBox
        Me.AdditionalYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.AdditionalYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.AdditionalYNAnswerIDComboBox_Label = New Label With {.Caption = "Units Aquired?:"}
        Me.AdditionalYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Every date picker here shares the same bounds and display format, so a change to one
        ' range or format would usually apply to all five.
        Dim AdditionDateDatePicker = New DatePicker With {.Name = "AdditionDateDatePicker", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
        Me.AdditionDateDatePicker = AdditionDateDatePicker
        Me.AdditionDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.AdditionDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.AdditionDateDatePicker_Label = New Label With {.Caption = "Additional Units Date Acquired:"}
        Me.AdditionDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Country and currency are both required combo boxes with no items set here. Their
        ' captions carry the required marker.
        Dim CountryIDComboBox = New ComboBox With {.Name = "CountryIDComboBox", .IsRequired = True, .Height = 23}
        Me.CountryIDComboBox = CountryIDComboBox
        Me.CountryIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.CountryIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.CountryIDComboBox_Label = New Label With {.Caption = "PFIC Country: *"}
        Me.CountryIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        Dim CurrencyIDComboBox = New ComboBox With {.Name = "CurrencyIDComboBox", .IsRequired = True, .Height = 23}
        Me.CurrencyIDComboBox = CurrencyIDComboBox
        Me.CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.CurrencyIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.CurrencyIDComboBox_Label = New Label With {.Caption = "PFIC Currency: *"}
        Me.CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' The distribution amount uses the same range, length and "n2" format as the other money
        ' boxes.
        Dim DistributionAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "DistributionAmtTextBox", .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
        Me.DistributionAmtTextBox = DistributionAmtTextBox
        Me.DistributionAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.DistributionAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.DistributionAmtTextBox_Label = New Label With {.Caption = "Distribution Amount:"}
        Me.DistributionAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' The distribution date is checked only against the shared picker bounds. No rule here
        ' links it to the start, end or acquisition dates.
        Dim DistributionDateDatePicker = New DatePicker With {.Name = "DistributionDateDatePicker", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
        Me.DistributionDateDatePicker = DistributionDateDatePicker
        Me.DistributionDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.DistributionDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.DistributionDateDatePicker_Label = New Label With {.Caption = "Distribution Date:"}
        Me.DistributionDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' Nothing in this class requires the end date to come after the start date. Each picker is
        ' limited only by its own bounds.
        Dim EndDateDatePicker = New DatePicker With {.Name = "EndDateDatePicker", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
        Me.EndDateDatePicker = EndDateDatePicker
        Me.EndDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.EndDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.EndDateDatePicker_Label = New Label With {.Caption = "PFIC End Date:"}
        Me.EndDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' The caption text differs from the property name. Search by caption when tracing a field
        ' from what the screen shows.
        Dim EndOfYearValueTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "EndOfYearValueTextBox", .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
        Me.EndOfYearValueTextBox = EndOfYearValueTextBox
        Me.EndOfYearValueTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.EndOfYearValueTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.EndOfYearValueTextBox_Label = New Label With {.Caption = "E.O.Y Share Value:"}
        Me.EndOfYearValueTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Required, so its caption carries the marker. The first-year filing and first-year traded
        ' boxes that follow are optional.
        Dim FirstYearAcquiredYNAnswerIDComboBox = New ComboBox With {.Name = "FirstYearAcquiredYNAnswerIDComboBox", .IsRequired = True, .Height = 23}
        Me.FirstYearAcquiredYNAnswerIDComboBox = FirstYearAcquiredYNAnswerIDComboBox
        Me.FirstYearAcquiredYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.FirstYearAcquiredYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.FirstYearAcquiredYNAnswerIDComboBox_Label = New Label With {.Caption = "First Year Acquired?: *"}
        Me.FirstYearAcquiredYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        Dim FirstYearFilingYNAnswerIDComboBox = New ComboBox With {.Name = "FirstYearFilingYNAnswerIDComboBox", .Height = 23}
        Me.FirstYearFilingYNAnswerIDComboBox = FirstYearFilingYNAnswerIDComboBox
        Me.FirstYearFilingYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.FirstYearFilingYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.FirstYearFilingYNAnswerIDComboBox_Label = New Label With {.Caption = "First Year Filing?:"}
        Me.FirstYearFilingYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        Dim FirstYearTradedYNAnswerIDComboBox = New ComboBox With {.Name = "FirstYearTradedYNAnswerIDComboBox", .Height = 23}
        Me.FirstYearTradedYNAnswerIDComboBox = FirstYearTradedYNAnswerIDComboBox
        Me.FirstYearTradedYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.FirstYearTradedYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.FirstYearTradedYNAnswerIDComboBox_Label = New Label With {.Caption = "First Year Traded?:"}
        Me.FirstYearTradedYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' The caption doesn't repeat the form number in the property name, so the user sees only
        ' "Previous Year Form Filed?".
        Dim Form8621FiledYNAnswerIDComboBox = New ComboBox With {.Name = "Form8621FiledYNAnswerIDComboBox", .IsRequired = True, .Height = 23}
        Me.Form8621FiledYNAnswerIDComboBox = Form8621FiledYNAnswerIDComboBox
        Me.Form8621FiledYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.Form8621FiledYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.Form8621FiledYNAnswerIDComboBox_Label = New Label With {.Caption = "Previous Year Form Filed?: *"}
        Me.Form8621FiledYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        Dim MarkToMarketYNAnswerIDComboBox = New ComboBox With {.Name = "MarkToMarketYNAnswerIDComboBox", .Height = 23}
        Me.MarkToMarketYNAnswerIDComboBox = MarkToMarketYNAnswerIDComboBox
        Me.MarkToMarketYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.MarkToMarketYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.MarkToMarketYNAnswerIDComboBox_Label = New Label With {.Caption = "Mark to Market?:"}
        Me.MarkToMarketYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' The three past-distribution boxes differ only in their name and caption. Their range,
        ' length and "n2" format are the same.
        Dim PastDistributionYear1AmtTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "PastDistributionYear1AmtTextBox", .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
        Me.PastDistributionYear1AmtTextBox = PastDistributionYear1AmtTextBox
        Me.PastDistributionYear1AmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.PastDistributionYear1AmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.PastDistributionYear1AmtTextBox_Label = New Label With {.Caption = "Past Distribution Year 1:"}
        Me.PastDistributionYear1AmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        Dim PastDistributionYear2AmtTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "PastDistributionYear2AmtTextBox", .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
        Me.PastDistributionYear2AmtTextBox = PastDistributionYear2AmtTextBox
        Me.PastDistributionYear2AmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.PastDistributionYear2AmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.PastDistributionYear2AmtTextBox_Label = New Label With {.Caption = "Past Distribution Year 2:"}
        Me.PastDistributionYear2AmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        Dim PastDistributionYear3AmtTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "PastDistributionYear3AmtTextBox", .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
        Me.PastDistributionYear3AmtTextBox = PastDistributionYear3AmtTextBox
        Me.PastDistributionYear3AmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.PastDistributionYear3AmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.PastDistributionYear3AmtTextBox_Label = New Label With {.Caption = "Past Distribution Year 3:"}
        Me.PastDistributionYear3AmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' Required and multi-line, with at most 200 characters, twice the limit of the name box
        ' below. Its caption says "Class Of Shares", not the property name.
        Dim PFICDescTextBox = New NonMaskedTextBox With {.Name = "PFICDescTextBox", .IsRequired = True, .MaxLength = 200,
          .IsMultiLine = True, .Height = 23}
        Me.PFICDescTextBox = PFICDescTextBox
        Me.PFICDescTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.PFICDescTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.PFICDescTextBox_Label = New Label With {.Caption = "Class Of Shares: *"}
        Me.PFICDescTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' Required, with at most 100 characters.
        Dim PFICNameTextBox = New NonMaskedTextBox With {.Name = "PFICNameTextBox", .IsRequired = True, .MaxLength = 100,
          .Height = 23}
        Me.PFICNameTextBox = PFICNameTextBox
        Me.PFICNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.PFICNameTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.PFICNameTextBox_Label = New Label With {.Caption = "Name of PFIC: *"}
        Me.PFICNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' The two QEF combo boxes are optional and start with no items.
        Dim QEFForeignPartnershipYNAnswerIDComboBox = New ComboBox With {.Name = "QEFForeignPartnershipYNAnswerIDComboBox", .Height = 23}
        Me.QEFForeignPartnershipYNAnswerIDComboBox = QEFForeignPartnershipYNAnswerIDComboBox
        Me.QEFForeignPartnershipYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.QEFForeignPartnershipYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.QEFForeignPartnershipYNAnswerIDComboBox_Label = New Label With {.Caption = "QEF Foreign Partnership?:"}
        Me.QEFForeignPartnershipYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        Dim QEFYNAnswerIDComboBox = New ComboBox With {.Name = "QEFYNAnswerIDComboBox", .Height = 23}
        Me.QEFYNAnswerIDComboBox = QEFYNAnswerIDComboBox
        Me.QEFYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.QEFYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.QEFYNAnswerIDComboBox_Label = New Label With {.Caption = "Qualified Electing Fund?:"}
        Me.QEFYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        Dim SaleInCapitalGainYNAnswerIDComboBox = New ComboBox With {.Name = "SaleInCapitalGainYNAnswerIDComboBox", .Height = 23}
        Me.SaleInCapitalGainYNAnswerIDComboBox = SaleInCapitalGainYNAnswerIDComboBox
        Me.SaleInCapitalGainYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.SaleInCapitalGainYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.SaleInCapitalGainYNAnswerIDComboBox_Label = New Label With {.Caption = "Capital Gains Sale?:"}
        Me.SaleInCapitalGainYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        Dim SoldYNAnswerIDComboBox = New ComboBox With {.Name = "SoldYNAnswerIDComboBox", .Height = 23}
        Me.SoldYNAnswerIDComboBox = SoldYNAnswerIDComboBox
        Me.SoldYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.SoldYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.SoldYNAnswerIDComboBox_Label = New Label With {.Caption = "Units Sold?:"}
        Me.SoldYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Same bounds and format as the end date picker, with no rule tying the two together here.
        Dim StartDateDatePicker = New DatePicker With {.Name = "StartDateDatePicker", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
        Me.StartDateDatePicker = StartDateDatePicker
        Me.StartDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.StartDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.StartDateDatePicker_Label = New Label With {.Caption = "PFIC Start Date:"}
        Me.StartDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' Like the additional-units box, a value of 0 is allowed, because MinValue is 0 and not 1.
        Dim StartOfYearNoOfUnitsTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "StartOfYearNoOfUnitsTextBox", .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "g", .Height = 23}
        Me.StartOfYearNoOfUnitsTextBox = StartOfYearNoOfUnitsTextBox
        Me.StartOfYearNoOfUnitsTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.StartOfYearNoOfUnitsTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.StartOfYearNoOfUnitsTextBox_Label = New Label With {.Caption = "Start Of Year Units:"}
        Me.StartOfYearNoOfUnitsTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' Uses "n2" like the other money boxes, so the value shows with two decimals. The caption
        ' calls it an adjusted cost, not a value.
        Dim StartOfYearValueTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "StartOfYearValueTextBox", .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
        Me.StartOfYearValueTextBox = StartOfYearValueTextBox
        Me.StartOfYearValueTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.StartOfYearValueTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.StartOfYearValueTextBox_Label = New Label With {.Caption = "Start Of Year Adjusted Cost:"}
        Me.StartOfYearValueTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' Required, with no items supplied here. The caption lists taxpayer, spouse and joint as
        ' the choices the user is asked to pick from.
        Dim TSJTypeIDComboBox = New ComboBox With {.Name = "TSJTypeIDComboBox", .IsRequired = True, .Height = 23}
        Me.TSJTypeIDComboBox = TSJTypeIDComboBox
        Me.TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.TSJTypeIDComboBox_Label = New Label With {.Caption = "Taxpayer / Spouse / Joint: *"}
        Me.TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Optional and starts with no items, like most yes/no boxes.
        Dim UnreversedIinclusionYNAnswerIDComboBox = New ComboBox With {.Name = "UnreversedIinclusionYNAnswerIDComboBox", .Height = 23}
        Me.UnreversedIinclusionYNAnswerIDComboBox = UnreversedIinclusionYNAnswerIDComboBox
        Me.UnreversedIinclusionYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        Me.UnreversedIinclusionYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Show
        Me.UnreversedIinclusionYNAnswerIDComboBox_Label = New Label With {.Caption = "Unreversed Inclusions?:"}
        Me.UnreversedIinclusionYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' Required and multi-line, with no MaxLength set, unlike every other text box in this
        ' class. Its length limit is whatever the control defaults to.
        Dim FullAddressTextBox = New NonMaskedTextBox With {.Name = "FullAddressTextBox", .IsRequired = True, .IsMultiLine = True, .Height = 23}
        Me.FullAddressTextBox = FullAddressTextBox
        Me.FullAddressTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' This is the only input given Enable instead of Show as its design permission type, so it
        ' is set up differently from every other field here.
        Me.FullAddressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Enable
        Me.FullAddressTextBox_Label = New Label With {.Caption = "Address: *"}
        Me.FullAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

End Class

End Namespace
