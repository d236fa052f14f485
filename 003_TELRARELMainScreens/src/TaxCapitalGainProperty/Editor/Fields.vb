' Builds and holds the controls for an editor screen that records the capital gain on one property
' sale. The screen has a header with title and subtitle labels, input controls that mostly come
' with a caption label, and the Close, Save, Delete and edit-address buttons. The constructor
' creates every control in one pass and sets its name, height, required flag, numeric or date
' limits and display format. It then gives the same security group to every input, every label and
' each data button, and a design permission type to each input. The nullable ID and flag
' properties are filled by code outside this class, and nothing in the class reads them.
Namespace TaxCapitalGainProperty.Editor
  ''' <summary>
  ''' Only the three header labels are bound to the IFields interface through Implements clauses.
  ''' Every other member is a public property reachable only through the Fields type itself.
  ''' </summary>
  Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Receives the configuration passed to the constructor and is assigned once there. Being
    ''' ReadOnly, it cannot be replaced afterwards.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region " Set main window fields ------------------------------------------------------"
#Region " Header Panel Controls "
    ''' <summary>
    ''' The constructor gives this label a fixed caption and white text, and passes GetFont a size
    ''' argument of 14, against 12 for the subtitle.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelSubTitleLabel
    ''' <summary>
    ''' Unlike the title and subtitle, the constructor never assigns this label, so it is Nothing
    ''' after construction until code elsewhere sets it. Anything reading it through IFields must
    ''' allow for that.
    ''' </summary>
    Public Property HeaderPanelUserInfoLabel As RalnoRo.WinForms.Controls.Labels.Label Implements RalnoRo.WinForms.Interfaces.IFields.HeaderPanelUserInfoLabel

#End Region

#End Region

#Region "Form Specific Fields"

    ''' <summary>
    ''' This is the only property here with a non-Nothing initializer. Property initializers run
    ''' before the constructor body, so the value is already set while the controls are being built.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4165
    Public Property PropertyAddressID As Integer? = Nothing 'To be auto set via helper function
    ''' <summary>
    ''' These IDs are nullable so that Nothing stays distinct from 0, which a plain Integer would
    ''' default to and could not tell apart from a real key of 0.
    ''' </summary>
    Public Property TaxCapitalGainPropertyID As Integer? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    ''' <summary>
    ''' Boolean? gives three states: Nothing before the flag is worked out, then True or False. In
    ''' VB an If on a Nothing nullable Boolean takes the False branch, so code testing these flags
    ''' cannot tell "not yet set" from False unless it checks HasValue first.
    ''' </summary>
    Public Property InclSpouse_IsNo As Boolean? = Nothing     'To be auto set via SetFieldVisibility
    Public Property IsUS As Boolean? = Nothing     'To be auto set via SetFieldVisibility
    Public Property IsVersion2OrGreater As Boolean? = Nothing     'To be auto set via SetFieldVisibility
    Public Property Settlement_IsYes As Boolean? = Nothing     'To be auto set via SetFieldVisibility
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing     'To be auto set via SetFieldVisibility
    ''' <summary>
    ''' VersionNo and IsVersion2OrGreater are separate properties, so nothing in this class keeps
    ''' them consistent with each other.
    ''' </summary>
    Public Property VersionNo As Integer? = Nothing

    ''' <summary>
    ''' Every input below, except the settlement currency combo, has a companion property with the
    ''' same name plus _Label that holds its caption.
    ''' </summary>
    Public Property CurrencyIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property CurrencyIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property EverRentedYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property EverRentedYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property HomeExclusionYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property HomeExclusionYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property IsOwned2YearsCheckBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property IsOwned2YearsCheckBox As RalnoRo.WinForms.Controls.CheckBoxes.CheckBox
    Public Property MortgageLastNegotiatedDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property MortgageLastNegotiatedDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property MortgageOriginationDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property MortgageOriginationDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property NoOfRentalDaysTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    ''' <summary>
    ''' Typed as Integer, while the amount boxes below use Decimal, so the value this box yields is
    ''' a whole number.
    ''' </summary>
    Public Property NoOfRentalDaysTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property OtherSaleYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property OtherSaleYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property PrimaryResidenceYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property PrimaryResidenceYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property PropertyImprovementYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property PropertyImprovementYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property PurchaseDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property PurchaseDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property PurchasePriceTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property PurchasePriceTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property SaleDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property SaleDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property SaleExpenseAmtTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property SaleExpenseAmtTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property SaleExpenseTextTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property SaleExpenseTextTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
    Public Property SalePriceTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property SalePriceTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property SettlementAmtTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property SettlementAmtTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property SettlementCurrencyIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property SettlementDateDatePicker_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property SettlementDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
    Public Property SettlementYNAnswerIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property SettlementYNAnswerIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property TSJTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TSJTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
    Public Property PropertyFullAddressTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property PropertyFullAddressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox

#End Region

    ''' <summary>
    ''' The constructor gives these three buttons a height of 29, while the inputs and the
    ''' edit-address button get 23.
    ''' </summary>
    Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button
    Public Property Main_EditPropertyAddressButton As RalnoRo.WinForms.Controls.Buttons.Button

    ''' <summary>
    ''' Builds every control to one pattern. It first creates the control with its initial
    ''' properties, then sets ControlPermissions.SecurityGroup, and for inputs also
    ''' DesignPermissionType. ControlPermissions is used straight after each New, so every control
    ''' type here must create that object itself, or the constructor would throw a
    ''' NullReferenceException partway through and leave later controls as Nothing.
    ''' </summary>
    Public Sub New(configuration As Configuration)

      ' Stored before any control is created; no later step in the constructor uses it.
      _cfg = configuration

      ' The title alone gets a fixed caption. The subtitle is created without one, so its text
      ' must be supplied after construction.
      HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Real Property Capital Gain"}
      HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label() With {.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

      'Define Cancel Button
      MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
        .Name = "CancelButton",
        .Caption = "&Close",
        .Height = 29,
        .DefaultTabStop = False}

      'Define Save Button
      MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
        .IsDataAction = True,
        .Caption = "&Save",
        .Height = 29,
        .DefaultTabStop = False}
      ' The security group is set after the With block because it belongs to the
      ' ControlPermissions sub-object, and a VB object initializer can only assign direct members.
      ' The Close button above gets no security group and is not marked IsDataAction.
      MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      'Define Delete Button
      MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
        .IsDataAction = True,
        .Caption = "&Delete",
        .Height = 29,
        .DefaultTabStop = False}
      ' Uses the same security group as Save, and both are marked IsDataAction.
      MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' DefaultTabStop is left unset here, while Close, Save and Delete all set it to False. Like
      ' Save and Delete it is marked IsDataAction and gets the same security group.
      Main_EditPropertyAddressButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {.Caption = ">>", .Name = "EditPropertyAddress", .Height = 23, .IsDataAction = True}
      Main_EditPropertyAddressButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Required inputs get IsRequired = True and a caption ending in ": *". That applies to the
      ' currency, ever-rented, property-improvement, purchase-date, purchase-price, sale-date and
      ' sale-price controls and to TSJTypeIDComboBox; the other inputs are optional.
      CurrencyIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "CurrencyIDComboBox", .IsRequired = True, .Height = 23}
      CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' Every input gets Invisible as its design permission type, apart from IsOwned2YearsCheckBox
      ' and PropertyFullAddressTextBox, which get ReadOnly instead.
      CurrencyIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      CurrencyIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Currency: *"}
      ' Labels get the security group but, unlike their inputs, no design permission type.
      CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' No combo box is given items anywhere in this constructor, so each must be filled before it
      ' can offer choices.
      EverRentedYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "EverRentedYNAnswerIDComboBox", .IsRequired = True, .Height = 23}
      EverRentedYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      EverRentedYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      EverRentedYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Ever Rented?: *"}
      EverRentedYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      HomeExclusionYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "HomeExclusionYNAnswerIDComboBox", .Height = 23}
      HomeExclusionYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      HomeExclusionYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      HomeExclusionYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Home Exclusion?:"}
      HomeExclusionYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      IsOwned2YearsCheckBox = New RalnoRo.WinForms.Controls.CheckBoxes.CheckBox() With {.Name = "IsOwned2YearsCheckBox", .Height = 23}
      IsOwned2YearsCheckBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' One of only two inputs set to ReadOnly rather than Invisible; the other is
      ' PropertyFullAddressTextBox.
      IsOwned2YearsCheckBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
      IsOwned2YearsCheckBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Owned 2 Years?:"}
      IsOwned2YearsCheckBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' All date pickers share one setup. MinValue and MaxValue are strings of the form
      ' 01/01/yyyy, which read the same whether parsed day-first or month-first. The display
      ' format is a two-digit day, an abbreviated month name and a four-digit year, so the shown
      ' date does not depend on a culture's day/month order.
      MortgageLastNegotiatedDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "MortgageLastNegotiatedDateDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
      MortgageLastNegotiatedDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
      MortgageLastNegotiatedDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      MortgageLastNegotiatedDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Mortgage Last Negotiated Date:"}
      MortgageLastNegotiatedDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      MortgageOriginationDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "MortgageOriginationDateDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
      MortgageOriginationDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
      MortgageOriginationDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      MortgageOriginationDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Mortgage Origination Date:"}
      MortgageOriginationDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' The n0 format shows whole numbers with group separators and no decimals; for example, 1500
      ' displays as 1,500 in a culture that groups with commas. MinValue 0 rules out a negative
      ' count of days.
      NoOfRentalDaysTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Integer)() With {.Name = "NoOfRentalDaysTextBox", .MinValue = 0,
        .MaxValue = 2000000000, .MaxLength = 9,
        .FormatString = "n0", .Height = 23
      }
      NoOfRentalDaysTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      NoOfRentalDaysTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      ' The caption speaks of a duration in days, while the property names speak of rental days;
      ' both refer to this one box.
      NoOfRentalDaysTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Duration (Days):"}
      NoOfRentalDaysTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      OtherSaleYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "OtherSaleYNAnswerIDComboBox", .Height = 23}
      OtherSaleYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      OtherSaleYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      OtherSaleYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Sold Any Other Home?:"}
      OtherSaleYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      PrimaryResidenceYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "PrimaryResidenceYNAnswerIDComboBox", .Height = 23}
      PrimaryResidenceYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      PrimaryResidenceYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      PrimaryResidenceYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Primary Residence?:"}
      PrimaryResidenceYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      PropertyImprovementYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "PropertyImprovementYNAnswerIDComboBox", .IsRequired = True, .Height = 23}
      PropertyImprovementYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      PropertyImprovementYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      PropertyImprovementYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Property Improvement?: *"}
      PropertyImprovementYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' The purchase and sale dates are the only required date pickers; the mortgage and
      ' settlement dates are all optional.
      PurchaseDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "PurchaseDateDatePicker", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
      PurchaseDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
      PurchaseDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      PurchaseDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Purchase Date: *"}
      PurchaseDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' Amount boxes use n2, which shows two decimals with group separators. The upper limit
      ' 100000000000 displays as 100,000,000,000.00, which is 18 characters and within MaxLength
      ' 28. MinValue 0 blocks a negative price.
      PurchasePriceTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)() With {.Name = "PurchasePriceTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
      PurchasePriceTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      PurchasePriceTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      PurchasePriceTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Purchase Price: *"}
      PurchasePriceTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      SaleDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "SaleDateDatePicker", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
      SaleDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
      SaleDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      SaleDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Sale Date: *"}
      SaleDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' Has the same limits and format as the price boxes but is not required, and its caption has
      ' no asterisk.
      SaleExpenseAmtTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)() With {.Name = "SaleExpenseAmtTextBox", .MinValue = 0,
        .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23
      }
      SaleExpenseAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SaleExpenseAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      SaleExpenseAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Selling Expenses Amount:"}
      SaleExpenseAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' Plain multi-line text limited to 250000 characters, yet created at the same height of 23
      ' as the single-line inputs.
      SaleExpenseTextTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "SaleExpenseTextTextBox", .MaxLength = 250000, .IsMultiLine = True, .Height = 23}
      SaleExpenseTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SaleExpenseTextTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      SaleExpenseTextTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Selling Expenses Desc:"}
      SaleExpenseTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      SalePriceTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)() With {.Name = "SalePriceTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
      SalePriceTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SalePriceTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      SalePriceTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Sale Price: *"}
      SalePriceTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' The settlement amount, its currency combo, the settlement date and
      ' SettlementYNAnswerIDComboBox are all created as optional.
      SettlementAmtTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)() With {.Name = "SettlementAmtTextBox", .MinValue = 0,
        .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23
      }
      SettlementAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SettlementAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      SettlementAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Mortgage Settlement Amt:"}
      SettlementAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' The only input the constructor creates without a caption label.
      SettlementCurrencyIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "SettlementCurrencyIDComboBox", .Height = 23}
      SettlementCurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SettlementCurrencyIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      SettlementDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker() With {.Name = "SettlementDateDatePicker", .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
      SettlementDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
      SettlementDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      SettlementDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Mortgage Settlement Date:"}
      SettlementDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      SettlementYNAnswerIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "SettlementYNAnswerIDComboBox", .Height = 23}
      SettlementYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SettlementYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      SettlementYNAnswerIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Mortgage Settled?:"}
      SettlementYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      TSJTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "TSJTypeIDComboBox", .IsRequired = True, .Height = 23}
      TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Invisible
      TSJTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Capital Gain Recipient: *"}
      TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' Multi-line like SaleExpenseTextTextBox, but with no MaxLength set here, and given ReadOnly
      ' instead of Invisible.
      PropertyFullAddressTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "PropertyFullAddressTextBox", .IsMultiLine = True, .Height = 23}
      PropertyFullAddressTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      PropertyFullAddressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.ReadOnly
      PropertyFullAddressTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Property Address *:"}
      ' This is the last control set up. Every label and input created above has now received the
      ' same security group.
      PropertyFullAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
    End Sub

  End Class
End Namespace
