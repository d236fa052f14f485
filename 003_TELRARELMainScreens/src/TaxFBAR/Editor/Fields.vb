' Creates and holds the controls of the foreign financial account editor, together with a few
' nullable record keys and flags that describe the record being edited. The constructor builds
' each label, button and input control, giving it a caption, a height, input limits and a required
' mark where one applies. Most controls are also tied to the "TDO Submissions" security group and
' given a permission type. The class does no layout, loading or saving; it only creates and
' configures controls and exposes them as public properties. The control properties hold Nothing
' until the constructor has run, and callers may replace any of them afterwards through their
' public setters.
Imports RalnoRo
Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace TaxFBAR.Editor
  ''' <summary>
  ''' Only the three header labels carry Implements clauses, so code that holds this object as
  ''' IFields sees just those labels; the buttons, editors and state values are reachable only
  ''' through the concrete Fields type.
  ''' </summary>
  Public Class Fields : Implements IFields

#Region "Fields"

    ''' <summary>
    ''' Assigned once in the constructor and ReadOnly after that, so an instance stays bound to the
    ''' configuration it was built with for its whole lifetime.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

#Region "Header Panel Fields"
    ''' <summary>
    ''' Auto-implemented with public setters, so a caller can swap in a different label after
    ''' construction and replace the one styled in the constructor; the interface mapping follows
    ''' the property, not the particular label object.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
#End Region

    ''' <summary>
    ''' Nullable, but it starts with a fixed value from its initializer rather than Nothing, unlike
    ''' the record keys below; callers may overwrite it or clear it.
    ''' </summary>
    Public Property AppScreenID As Int32? = 4996

#Region "Main Panel Fields"

#Region "Buttons"
    ''' <summary>
    ''' The Save, Cancel and Delete buttons are 29 high, taller than the 23 used for editors and for
    ''' the edit-address button; Save and Delete carry the security group and IsDataAction, while
    ''' Cancel has neither.
    ''' </summary>
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button
    ''' <summary>
    ''' Uses "&gt;&gt;" as its caption and the editor height of 23, and it keeps the library's
    ''' default tab-stop setting, unlike the three main buttons.
    ''' </summary>
    Public Property Main_EditAddressButton As Button
#End Region
    ''' <summary>
    ''' These are nullable, so Nothing means the value has not been set, which stays distinct from
    ''' zero or False; nothing in this class assigns them after their initializers.
    ''' </summary>
    Public Property BranchAddressID As Integer? = Nothing
    Public Property HasProformaData As Boolean? = Nothing


#End Region

#Region "Data Fields"
    Public Property TaxFBARID As Integer? = Nothing
    Public Property TaxReturnID As Integer? = Nothing

    'A Boolean Flag to help us hide/show controls on the editor UI depending on whether
    'an FBAR has joint account holders or not (eg. Spouse on the return)
    Public Property InclSpouse_IsNo As Boolean? = Nothing

    'A Boolean Flag to help us hide/show controls on the editor UI depending on whether
    'an FBAR has joint account holders or not (others, not spouse on the return)
    Public Property IsJointAccountWithOthers As Boolean? = Nothing

    'A Boolean Flag to help us hide/show controls on the editor UI depending on whether
    'an FBAR has a signature authority or not 
    Public Property IsSignatureAuthority As Boolean? = Nothing

    ''' <summary>
    ''' Each input control is paired with a label property named after it with the suffix _Label,
    ''' and the constructor creates each pair in one block; new fields should follow the same naming
    ''' so the pairing stays easy to see.
    ''' </summary>
    Public Property AccountCashAmtTextBox_Label As Label
    ''' <summary>
    ''' Amounts are held as Decimal through MaskedNumericTextBox(Of Decimal), which keeps cents
    ''' exact where Double would round in binary; the five amount boxes differ in their limits and
    ''' permission types, as set in the constructor.
    ''' </summary>
    Public Property AccountCashAmtTextBox As MaskedNumericTextBox(Of Decimal)

    Public Property AccountCurrencyIDComboBox_Label As Label
    ''' <summary>
    ''' Combo boxes whose names contain YNAnswerID all get captions phrased as questions ending in
    ''' "?:"; no combo box has items added in this class, so their lists must be filled after
    ''' construction.
    ''' </summary>
    Public Property AccountCurrencyIDComboBox As ComboBox

    Public Property AccountHoldsYearEndCashYNAnswerIDComboBox_Label As Label
    Public Property AccountHoldsYearEndCashYNAnswerIDComboBox As ComboBox

    Public Property AccountIncludesSharesYNAnswerIDComboBox_Label As Label
    Public Property AccountIncludesSharesYNAnswerIDComboBox As ComboBox

    Public Property AccountOwnershipTypeIDComboBox_Label As Label
    Public Property AccountOwnershipTypeIDComboBox As ComboBox

    Public Property AccountRefTextBox_Label As Label
    ''' <summary>
    ''' Free-text boxes each get a MaxLength in the constructor: 40 for the account number, 50 for
    ''' the signature authority first name and 100 for the rest, except the branch address box,
    ''' which is given none.
    ''' </summary>
    Public Property AccountRefTextBox As NonMaskedTextBox

    Public Property BankNameTextBox_Label As Label
    Public Property BankNameTextBox As NonMaskedTextBox

    Public Property CanadianRESPThresholdYNAnswerIDComboBox_Label As Label
    Public Property CanadianRESPThresholdYNAnswerIDComboBox As ComboBox

    Public Property CanadianTFSATypeIDComboBox_Label As Label
    Public Property CanadianTFSATypeIDComboBox As ComboBox

    Public Property CloseDateDatePicker_Label As Label
    ''' <summary>
    ''' The two date pickers share the same range, display format and permission type, and differ
    ''' only in Name and caption.
    ''' </summary>
    Public Property CloseDateDatePicker As DatePicker

    Public Property ClosedThisYearYNAnswerIDComboBox_Label As Label
    Public Property ClosedThisYearYNAnswerIDComboBox As ComboBox

    Public Property CountryIDComboBox_Label As Label
    Public Property CountryIDComboBox As ComboBox

    Public Property EarntInterestIncomeYNAnswerIDComboBox_Label As Label
    Public Property EarntInterestIncomeYNAnswerIDComboBox As ComboBox

    Public Property HighestPeakBalanceTextBox_Label As Label
    Public Property HighestPeakBalanceTextBox As MaskedNumericTextBox(Of Decimal)

    Public Property JointAccountHolderRelationshipTextTextBox_Label As Label
    Public Property JointAccountHolderRelationshipTextTextBox As NonMaskedTextBox

    Public Property JointAccountHolderTextTextBox_Label As Label
    Public Property JointAccountHolderTextTextBox As NonMaskedTextBox

    Public Property LifeInsuranceTypeIDComboBox_Label As Label
    Public Property LifeInsuranceTypeIDComboBox As ComboBox

    Public Property OpenDateDatePicker_Label As Label
    Public Property OpenDateDatePicker As DatePicker

    Public Property OpenedThisYearYNAnswerIDComboBox_Label As Label
    Public Property OpenedThisYearYNAnswerIDComboBox As ComboBox

    Public Property OtherAccountCriteriaYNAnswerIDComboBox_Label As Label
    Public Property OtherAccountCriteriaYNAnswerIDComboBox As ComboBox

    Public Property OtherAccountMedicalYNAnswerIDComboBox_Label As Label
    Public Property OtherAccountMedicalYNAnswerIDComboBox As ComboBox

    Public Property OtherFBARAccountTypeNameTextBox_Label As Label
    Public Property OtherFBARAccountTypeNameTextBox As NonMaskedTextBox

    Public Property PensionContributionTypeIDComboBox_Label As Label
    Public Property PensionContributionTypeIDComboBox As ComboBox

    Public Property PensionTypeIDComboBox_Label As Label
    Public Property PensionTypeIDComboBox As ComboBox

    Public Property SignatureAuthorityFirstNameTextBox_Label As Label
    Public Property SignatureAuthorityFirstNameTextBox As NonMaskedTextBox

    Public Property SignatureAuthorityNameTextBox_Label As Label
    Public Property SignatureAuthorityNameTextBox As NonMaskedTextBox

    Public Property SignatureAuthorityRefTextBox_Label As Label
    Public Property SignatureAuthorityRefTextBox As NonMaskedTextBox

    Public Property SignatureAuthorityRefTypeIDComboBox_Label As Label
    Public Property SignatureAuthorityRefTypeIDComboBox As ComboBox

    Public Property SignatureAuthorityRelationshipTextTextBox_Label As Label
    Public Property SignatureAuthorityRelationshipTextTextBox As NonMaskedTextBox

    Public Property SIPCriteriaYNAnswerIDComboBox_Label As Label
    Public Property SIPCriteriaYNAnswerIDComboBox As ComboBox

    Public Property SIPTypeIDComboBox_Label As Label
    Public Property SIPTypeIDComboBox As ComboBox

    Public Property TSJTypeIDComboBox_Label As Label
    Public Property TSJTypeIDComboBox As ComboBox

    Public Property UKCashISAYNAnswerIDComboBox_Label As Label
    Public Property UKCashISAYNAnswerIDComboBox As ComboBox

    Public Property UKContractBasedGroupPensionYNAnswerIDComboBox_Label As Label
    Public Property UKContractBasedGroupPensionYNAnswerIDComboBox As ComboBox

    Public Property USDHighestPeakBalanceTextBox_Label As Label
    ''' <summary>
    ''' The two USD amount boxes get no MinValue, MaxValue or MaxLength in the constructor, so they
    ''' run on the library defaults for range and length, unlike the other three amount boxes.
    ''' </summary>
    Public Property USDHighestPeakBalanceTextBox As MaskedNumericTextBox(Of Decimal)

    Public Property USDYearEndBalanceTextBox_Label As Label
    Public Property USDYearEndBalanceTextBox As MaskedNumericTextBox(Of Decimal)

    Public Property YearEndBalanceTextBox_Label As Label
    Public Property YearEndBalanceTextBox As MaskedNumericTextBox(Of Decimal)

#End Region

#Region "BranchFullAddressTextBox"
    ''' <summary>
    ''' The last three pairs use fully qualified type names; these are the same RalnoRo label, text
    ''' box and combo box types that the short names above resolve to through the file's Imports.
    ''' </summary>
    Public Property BranchFullAddressTextBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property BranchFullAddressTextBox As RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox
#End Region

#Region "FBARAccountTypeIDComboBox"
    Public Property FBARAccountTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property FBARAccountTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
#End Region

#Region "TaxPreferredSavingsAccountTypeIDComboBox"
    Public Property TaxPreferredSavingsAccountTypeIDComboBox_Label As RalnoRo.WinForms.Controls.Labels.Label
    Public Property TaxPreferredSavingsAccountTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
#End Region


#End Region

    ''' <summary>
    ''' Builds the controls in this order: header labels, buttons, the editor pairs in roughly
    ''' alphabetical order by property name, and then the branch address, account type and
    ''' tax-preferred savings type pairs. Each block touches only its own control and label.
    ''' </summary>
    Public Sub New(configuration As Configuration)

      _cfg = configuration

#Region "Header Panel Labels"
      ' The title is white with a size 14 font and a fixed caption; like the subtitle it gets no
      ' security group, unlike almost every other control built here.
      HeaderPanelTitleLabel = New Label With {
        .Font = StyleHelper.GetFont(14, False),
        .ForeColor = Color.White,
        .Caption = "Foreign Financial Account"
      }

      ' The subtitle is yellow with a size 12 font and, unlike the title, has no caption at
      ' construction; its text is left for the code that uses this instance to set.
      HeaderPanelSubTitleLabel = New Label With {
        .Font = StyleHelper.GetFont(12, False),
        .ForeColor = Color.Yellow
      }

#End Region

      'Main Cancel Button
      MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29}
      ' DefaultTabStop is turned off only for the Cancel, Save and Delete buttons; the
      ' edit-address button and the editors keep their library defaults.
      MainCancelButton.DefaultTabStop = False

      ' IsDataAction is set on Save, Delete and the edit-address button but not on Cancel, so any
      ' library handling keyed to that flag treats Cancel differently from the other three.
      MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29}
      MainSaveButton.DefaultTabStop = False
      ' The group name is repeated as a literal on every secured control and label in this
      ' constructor, so renaming the group means changing each occurrence.
      MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      'Main Delete Button
      MainDeleteButton = New Button() With {.IsDataAction = True, .Caption = "&Delete", .Height = 29}
      MainDeleteButton.DefaultTabStop = False
      MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Its Name is "EditAddress", and the cancel button's is "CancelButton"; neither matches its
      ' property name the way the editors' names do, and Save and Delete are given no Name at all.
      Main_EditAddressButton = New Button() With {.Caption = ">>", .Name = "EditAddress", .Height = 23}
      Main_EditAddressButton.IsDataAction = True
      Main_EditAddressButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' Each editor's Name is set to its own property name; keep the two in step when renaming
      ' either one.
      AccountCashAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "AccountCashAmtTextBox"}
      ' The range runs from 0, which excludes negative amounts, up to a MaxValue of
      ' 100,000,000,000 (10^11); the peak and year-end balance boxes repeat exactly these limits.
      AccountCashAmtTextBox.MinValue = 0
      AccountCashAmtTextBox.MaxValue = 100000000000D
      ' A MaxLength of 28 leaves room for the largest allowed value in its formatted form:
      ' 100,000,000,000.00 is 18 characters, counting the comma group separators and the decimal
      ' point.
      AccountCashAmtTextBox.MaxLength = 28
      ' "n2" is the .NET number format with group separators and exactly two decimals, so an entry
      ' of 1234.5 displays as 1,234.50 under a culture that uses comma grouping and a period as
      ' the decimal point.
      AccountCashAmtTextBox.FormatString = "n2"
      AccountCashAmtTextBox.Height = 23
      AccountCashAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' The editors get a DesignPermissionType as well as a security group, while the labels get
      ' only the group.
      AccountCashAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError

      AccountCashAmtTextBox_Label = New Label With {.Caption = "Account Cash Amt:"}
      AccountCashAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      AccountCurrencyIDComboBox = New ComboBox With {.Name = "AccountCurrencyIDComboBox"}
      ' IsRequired is set on eight controls, and each of their labels ends in " *"; the flag and
      ' the asterisk are set separately, so adding or removing a requirement means updating both.
      AccountCurrencyIDComboBox.IsRequired = True
      AccountCurrencyIDComboBox.Height = 23
      AccountCurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      AccountCurrencyIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      AccountCurrencyIDComboBox_Label = New Label With {.Caption = "Account Currency: *"}
      AccountCurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      AccountHoldsYearEndCashYNAnswerIDComboBox = New ComboBox With {.Name = "AccountHoldsYearEndCashYNAnswerIDComboBox"}
      AccountHoldsYearEndCashYNAnswerIDComboBox.Height = 23
      AccountHoldsYearEndCashYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      AccountHoldsYearEndCashYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      AccountHoldsYearEndCashYNAnswerIDComboBox_Label = New Label With {.Caption = "Account Holds Year-End Cash?:"}
      AccountHoldsYearEndCashYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      AccountIncludesSharesYNAnswerIDComboBox = New ComboBox With {.Name = "AccountIncludesSharesYNAnswerIDComboBox"}
      AccountIncludesSharesYNAnswerIDComboBox.Height = 23
      AccountIncludesSharesYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      AccountIncludesSharesYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      ' The caption text does not follow the property name here, so search by the caption when
      ' tracing this field on screen.
      AccountIncludesSharesYNAnswerIDComboBox_Label = New Label With {.Caption = "Potential PFIC Account?:"}
      AccountIncludesSharesYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      AccountOwnershipTypeIDComboBox = New ComboBox With {.Name = "AccountOwnershipTypeIDComboBox"}
      AccountOwnershipTypeIDComboBox.IsRequired = True
      AccountOwnershipTypeIDComboBox.Height = 23
      AccountOwnershipTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      AccountOwnershipTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      AccountOwnershipTypeIDComboBox_Label = New Label With {.Caption = "Account Ownership Type: *"}
      AccountOwnershipTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      AccountRefTextBox = New NonMaskedTextBox With {.Name = "AccountRefTextBox"}
      AccountRefTextBox.IsRequired = True
      ' The account number is the only text box capped at 40 characters.
      AccountRefTextBox.MaxLength = 40
      AccountRefTextBox.Height = 23
      AccountRefTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      AccountRefTextBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      AccountRefTextBox_Label = New Label With {.Caption = "Account Number: *"}
      AccountRefTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      BankNameTextBox = New NonMaskedTextBox With {.Name = "BankNameTextBox"}
      BankNameTextBox.IsRequired = True
      BankNameTextBox.MaxLength = 100
      BankNameTextBox.Height = 23
      BankNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      BankNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      BankNameTextBox_Label = New Label With {.Caption = "Institution Name: *"}
      BankNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      CanadianRESPThresholdYNAnswerIDComboBox = New ComboBox With {.Name = "CanadianRESPThresholdYNAnswerIDComboBox"}
      CanadianRESPThresholdYNAnswerIDComboBox.Height = 23
      CanadianRESPThresholdYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CanadianRESPThresholdYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      CanadianRESPThresholdYNAnswerIDComboBox_Label = New Label With {.Caption = "Canadian RESP More Than 4 Beneficiaries?:"}
      CanadianRESPThresholdYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      CanadianTFSATypeIDComboBox = New ComboBox With {.Name = "CanadianTFSATypeIDComboBox"}
      CanadianTFSATypeIDComboBox.Height = 23
      CanadianTFSATypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CanadianTFSATypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      CanadianTFSATypeIDComboBox_Label = New Label With {.Caption = "Canadian TFSA Type:"}
      CanadianTFSATypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' The close and open date pickers are built the same way; change their range or format
      ' together to keep them consistent.
      CloseDateDatePicker = New DatePicker With {.Name = "CloseDateDatePicker"}
      ' In both limit strings the day and month parts are 01, so the text reads the same whether
      ' it is parsed day-first or month-first.
      CloseDateDatePicker.MinValue = "01/01/1900"
      CloseDateDatePicker.MaxValue = "01/01/2050"
      ' "dd MMM yyyy" shows a two-digit day, the culture's abbreviated month name and a four-digit
      ' year, separated by spaces.
      CloseDateDatePicker.FormatString = "dd MMM yyyy"
      CloseDateDatePicker.Height = 23
      CloseDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
      CloseDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      CloseDateDatePicker_Label = New Label With {.Caption = "Closed Date:"}
      CloseDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ClosedThisYearYNAnswerIDComboBox = New ComboBox With {.Name = "ClosedThisYearYNAnswerIDComboBox"}
      ClosedThisYearYNAnswerIDComboBox.Height = 23
      ClosedThisYearYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ClosedThisYearYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      ClosedThisYearYNAnswerIDComboBox_Label = New Label With {.Caption = "Closed This Year?:"}
      ClosedThisYearYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      CountryIDComboBox = New ComboBox With {.Name = "CountryIDComboBox"}
      CountryIDComboBox.IsRequired = True
      CountryIDComboBox.Height = 23
      CountryIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      CountryIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      CountryIDComboBox_Label = New Label With {.Caption = "Country: *"}
      CountryIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      EarntInterestIncomeYNAnswerIDComboBox = New ComboBox With {.Name = "EarntInterestIncomeYNAnswerIDComboBox"}
      EarntInterestIncomeYNAnswerIDComboBox.Height = 23
      EarntInterestIncomeYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      EarntInterestIncomeYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      EarntInterestIncomeYNAnswerIDComboBox_Label = New Label With {.Caption = "Earnt Interest Income?:"}
      EarntInterestIncomeYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' The limits, length and format match the cash amount box, so the worked numbers given there
      ' apply here too.
      HighestPeakBalanceTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "HighestPeakBalanceTextBox"}
      HighestPeakBalanceTextBox.MinValue = 0
      HighestPeakBalanceTextBox.MaxValue = 100000000000D
      HighestPeakBalanceTextBox.MaxLength = 28
      HighestPeakBalanceTextBox.FormatString = "n2"
      HighestPeakBalanceTextBox.Height = 23
      HighestPeakBalanceTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      HighestPeakBalanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      HighestPeakBalanceTextBox_Label = New Label With {.Caption = "Highest Peak Balance:"}
      HighestPeakBalanceTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' The joint holder relationship and name boxes are optional, with no IsRequired and no
      ' asterisk, and each allows up to 100 characters of free text.
      JointAccountHolderRelationshipTextTextBox = New NonMaskedTextBox With {.Name = "JointAccountHolderRelationshipTextTextBox"}
      JointAccountHolderRelationshipTextTextBox.MaxLength = 100
      JointAccountHolderRelationshipTextTextBox.Height = 23
      JointAccountHolderRelationshipTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      JointAccountHolderRelationshipTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      JointAccountHolderRelationshipTextTextBox_Label = New Label With {.Caption = "Joint Account Holder Relationship:"}
      JointAccountHolderRelationshipTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      JointAccountHolderTextTextBox = New NonMaskedTextBox With {.Name = "JointAccountHolderTextTextBox"}
      JointAccountHolderTextTextBox.MaxLength = 100
      JointAccountHolderTextTextBox.Height = 23
      JointAccountHolderTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      JointAccountHolderTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      JointAccountHolderTextTextBox_Label = New Label With {.Caption = "Joint Account Holder Names:"}
      JointAccountHolderTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      LifeInsuranceTypeIDComboBox = New ComboBox With {.Name = "LifeInsuranceTypeIDComboBox"}
      LifeInsuranceTypeIDComboBox.Height = 23
      LifeInsuranceTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      LifeInsuranceTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      LifeInsuranceTypeIDComboBox_Label = New Label With {.Caption = "Life Insurance Type:"}
      LifeInsuranceTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      OpenDateDatePicker = New DatePicker With {.Name = "OpenDateDatePicker"}
      OpenDateDatePicker.MinValue = "01/01/1900"
      OpenDateDatePicker.MaxValue = "01/01/2050"
      OpenDateDatePicker.FormatString = "dd MMM yyyy"
      OpenDateDatePicker.Height = 23
      OpenDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
      OpenDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      OpenDateDatePicker_Label = New Label With {.Caption = "Opened Date:"}
      OpenDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      OpenedThisYearYNAnswerIDComboBox = New ComboBox With {.Name = "OpenedThisYearYNAnswerIDComboBox"}
      OpenedThisYearYNAnswerIDComboBox.Height = 23
      OpenedThisYearYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      OpenedThisYearYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      OpenedThisYearYNAnswerIDComboBox_Label = New Label With {.Caption = "Opened This Year?:"}
      OpenedThisYearYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      OtherAccountCriteriaYNAnswerIDComboBox = New ComboBox With {.Name = "OtherAccountCriteriaYNAnswerIDComboBox"}
      OtherAccountCriteriaYNAnswerIDComboBox.Height = 23
      OtherAccountCriteriaYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      OtherAccountCriteriaYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      ' This caption pairs with the SIPCriteria caption and differs only in Non-Retirement versus
      ' Retirement; keep the two worded in step.
      OtherAccountCriteriaYNAnswerIDComboBox_Label = New Label With {.Caption = "Rev. Proc 2020-17 Non-Retirement Plan?:"}
      OtherAccountCriteriaYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      OtherAccountMedicalYNAnswerIDComboBox = New ComboBox With {.Name = "OtherAccountMedicalYNAnswerIDComboBox"}
      OtherAccountMedicalYNAnswerIDComboBox.Height = 23
      OtherAccountMedicalYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      OtherAccountMedicalYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      OtherAccountMedicalYNAnswerIDComboBox_Label = New Label With {.Caption = "Account for Medical or Education?:"}
      OtherAccountMedicalYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      OtherFBARAccountTypeNameTextBox = New NonMaskedTextBox With {.Name = "OtherFBARAccountTypeNameTextBox"}
      OtherFBARAccountTypeNameTextBox.MaxLength = 100
      OtherFBARAccountTypeNameTextBox.Height = 23
      OtherFBARAccountTypeNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      OtherFBARAccountTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      OtherFBARAccountTypeNameTextBox_Label = New Label With {.Caption = "Account Type Other Details:"}
      OtherFBARAccountTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      PensionContributionTypeIDComboBox = New ComboBox With {.Name = "PensionContributionTypeIDComboBox"}
      PensionContributionTypeIDComboBox.Height = 23
      PensionContributionTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      PensionContributionTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      PensionContributionTypeIDComboBox_Label = New Label With {.Caption = "Pension Contribution Type:"}
      PensionContributionTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      PensionTypeIDComboBox = New ComboBox With {.Name = "PensionTypeIDComboBox"}
      PensionTypeIDComboBox.Height = 23
      PensionTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      PensionTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      PensionTypeIDComboBox_Label = New Label With {.Caption = "Employer Pension Type:"}
      PensionTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      SignatureAuthorityFirstNameTextBox = New NonMaskedTextBox With {.Name = "SignatureAuthorityFirstNameTextBox"}
      ' The first name is capped at 50 characters, half the 100 allowed for the last name or
      ' organization box that follows.
      SignatureAuthorityFirstNameTextBox.MaxLength = 50
      SignatureAuthorityFirstNameTextBox.Height = 23
      SignatureAuthorityFirstNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SignatureAuthorityFirstNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      SignatureAuthorityFirstNameTextBox_Label = New Label With {.Caption = "Signature Authority First Name:"}
      SignatureAuthorityFirstNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      SignatureAuthorityNameTextBox = New NonMaskedTextBox With {.Name = "SignatureAuthorityNameTextBox"}
      SignatureAuthorityNameTextBox.MaxLength = 100
      SignatureAuthorityNameTextBox.Height = 23
      SignatureAuthorityNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SignatureAuthorityNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      SignatureAuthorityNameTextBox_Label = New Label With {.Caption = "Signature Authority Last Name / Organization:"}
      SignatureAuthorityNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      SignatureAuthorityRefTextBox = New NonMaskedTextBox With {.Name = "SignatureAuthorityRefTextBox"}
      SignatureAuthorityRefTextBox.MaxLength = 100
      SignatureAuthorityRefTextBox.Height = 23
      SignatureAuthorityRefTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SignatureAuthorityRefTextBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      ' The reference is unmasked free text of up to 100 characters, and the reference-type combo
      ' box built next sits beside it.
      SignatureAuthorityRefTextBox_Label = New Label With {.Caption = "Signature Authority SSN or EIN:"}
      SignatureAuthorityRefTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      SignatureAuthorityRefTypeIDComboBox = New ComboBox With {.Name = "SignatureAuthorityRefTypeIDComboBox"}
      SignatureAuthorityRefTypeIDComboBox.Height = 23
      SignatureAuthorityRefTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SignatureAuthorityRefTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      SignatureAuthorityRefTypeIDComboBox_Label = New Label With {.Caption = "Signature Authority Ref Type:"}
      SignatureAuthorityRefTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      SignatureAuthorityRelationshipTextTextBox = New NonMaskedTextBox With {.Name = "SignatureAuthorityRelationshipTextTextBox"}
      SignatureAuthorityRelationshipTextTextBox.MaxLength = 100
      SignatureAuthorityRelationshipTextTextBox.Height = 23
      SignatureAuthorityRelationshipTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SignatureAuthorityRelationshipTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      SignatureAuthorityRelationshipTextTextBox_Label = New Label With {.Caption = "Signature Authority Relationship:"}
      SignatureAuthorityRelationshipTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      SIPCriteriaYNAnswerIDComboBox = New ComboBox With {.Name = "SIPCriteriaYNAnswerIDComboBox"}
      SIPCriteriaYNAnswerIDComboBox.Height = 23
      SIPCriteriaYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SIPCriteriaYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      SIPCriteriaYNAnswerIDComboBox_Label = New Label With {.Caption = "Rev. Proc 2020-17 Retirement Plan?:"}
      SIPCriteriaYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      SIPTypeIDComboBox = New ComboBox With {.Name = "SIPTypeIDComboBox"}
      SIPTypeIDComboBox.Height = 23
      SIPTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      SIPTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      SIPTypeIDComboBox_Label = New Label With {.Caption = "Self Invested Pension Plan Type:"}
      SIPTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      TSJTypeIDComboBox = New ComboBox With {.Name = "TSJTypeIDComboBox"}
      TSJTypeIDComboBox.IsRequired = True
      TSJTypeIDComboBox.Height = 23
      TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      TSJTypeIDComboBox_Label = New Label With {.Caption = "Account Holder: *"}
      TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      UKCashISAYNAnswerIDComboBox = New ComboBox With {.Name = "UKCashISAYNAnswerIDComboBox"}
      UKCashISAYNAnswerIDComboBox.Height = 23
      UKCashISAYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      UKCashISAYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      UKCashISAYNAnswerIDComboBox_Label = New Label With {.Caption = "UK ISA 100% cash?:"}
      UKCashISAYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      UKContractBasedGroupPensionYNAnswerIDComboBox = New ComboBox With {.Name = "UKContractBasedGroupPensionYNAnswerIDComboBox"}
      UKContractBasedGroupPensionYNAnswerIDComboBox.Height = 23
      UKContractBasedGroupPensionYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      UKContractBasedGroupPensionYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      UKContractBasedGroupPensionYNAnswerIDComboBox_Label = New Label With {.Caption = "UK Contract Based Group Pension?:"}
      UKContractBasedGroupPensionYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' The only setup here is the n2 format and the 23 height, with no range or length limits;
      ' the same holds for the USD year-end box that follows.
      USDHighestPeakBalanceTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "USDHighestPeakBalanceTextBox"}
      USDHighestPeakBalanceTextBox.FormatString = "n2"
      USDHighestPeakBalanceTextBox.Height = 23
      USDHighestPeakBalanceTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' DisableOnError is used for the two USD boxes and the branch address box, while every other
      ' editor uses HideOnError; choose between the two deliberately when adding a field.
      USDHighestPeakBalanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.DisableOnError
      USDHighestPeakBalanceTextBox_Label = New Label With {.Caption = "USD Highest Balance:"}
      USDHighestPeakBalanceTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      USDYearEndBalanceTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "USDYearEndBalanceTextBox"}
      USDYearEndBalanceTextBox.FormatString = "n2"
      USDYearEndBalanceTextBox.Height = 23
      USDYearEndBalanceTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      USDYearEndBalanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.DisableOnError
      USDYearEndBalanceTextBox_Label = New Label With {.Caption = "USD Year End Balance:"}
      USDYearEndBalanceTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      ' These repeat the cash and peak balance settings exactly (0 to 10^11, 28 characters, n2),
      ' so change all three together to keep the amount fields consistent.
      YearEndBalanceTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "YearEndBalanceTextBox"}
      YearEndBalanceTextBox.MinValue = 0
      YearEndBalanceTextBox.MaxValue = 100000000000D
      YearEndBalanceTextBox.MaxLength = 28
      YearEndBalanceTextBox.FormatString = "n2"
      YearEndBalanceTextBox.Height = 23
      YearEndBalanceTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      YearEndBalanceTextBox.ControlPermissions.DesignPermissionType = PermissionType.HideOnError
      YearEndBalanceTextBox_Label = New Label With {.Caption = "Year End Balance:"}
      YearEndBalanceTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
#Region "BranchFullAddressTextBox"
      ' The branch address box is the only multi-line editor; it is required, set to the same 23
      ' height as the single-line boxes, and given no MaxLength.
      BranchFullAddressTextBox = New RalnoRo.WinForms.Controls.TextBoxes.NonMaskedTextBox() With {.Name = "BranchFullAddressTextBox"}
      BranchFullAddressTextBox.IsRequired = True
      BranchFullAddressTextBox.IsMultiLine = True
      BranchFullAddressTextBox.Height = 23
      BranchFullAddressTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' This PermissionType is the same enum as the short form used above through Imports
      ' RalnoRo.WinForms.Security, written out in full.
      BranchFullAddressTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.DisableOnError
      BranchFullAddressTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Branch Address: *"}
      BranchFullAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
#End Region

#Region "FBARAccountTypeIDComboBox"
      ' The account type is required, unlike the tax-preferred savings type combo that follows,
      ' which has neither IsRequired nor an asterisk.
      FBARAccountTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "FBARAccountTypeIDComboBox"}
      FBARAccountTypeIDComboBox.IsRequired = True
      FBARAccountTypeIDComboBox.Height = 23
      FBARAccountTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      FBARAccountTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HideOnError
      FBARAccountTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Account Type: *"}
      FBARAccountTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

#End Region

#Region "TaxPreferredSavingsAccountTypeIDComboBox"
      ' This is the last pair built; like every combo box in this class it gets its name, height
      ' and permissions here but no items.
      TaxPreferredSavingsAccountTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox() With {.Name = "TaxPreferredSavingsAccountTypeIDComboBox"}
      TaxPreferredSavingsAccountTypeIDComboBox.Height = 23
      TaxPreferredSavingsAccountTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      TaxPreferredSavingsAccountTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.HideOnError
      TaxPreferredSavingsAccountTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label() With {.Caption = "Tax Preferred Savings Account Type:"}
      TaxPreferredSavingsAccountTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
#End Region

    End Sub


  End Class
End Namespace
