' Builds and holds the controls and state values for the non-US bank interest editor screen. The
' constructor creates each control up front and fixes its caption, size, input limits and number
' format. It puts every control except the Close button in the "TDO Submissions" security group.
' The nullable properties carry record context such as client, tax return and version; apart from
' the screen number, they start as Nothing and are left for other code to set. Each input marked
' IsRequired has a label caption ending in an asterisk, and the optional inputs have none.
Option Strict On
Option Explicit On

Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace TaxInterest_NonUS.Editor

  Public Class Fields
    Implements IFields
    ''' <summary>
    ''' Configuration passed to the constructor; it is read-only, so it stays fixed for the life of
    ''' this instance.
    ''' </summary>
    Private ReadOnly _cfg As Configuration

    ''' <summary>
    ''' Header labels required by IFields. The constructor sets fonts and colours for the title and
    ''' subtitle, and gives only the title a fixed caption. The user-info label is not created here
    ''' and stays Nothing until it is assigned.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

    ''' <summary>
    ''' Record context values. Because they are nullable, Nothing here is distinct from 0 or False.
    ''' AppScreenID is the only one that starts with a value.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4885
    Public Property ClientID As Integer? = Nothing
    Public Property HasProformaData As Boolean? = Nothing
    Public Property TaxInterestID As Integer? = Nothing
    Public Property TaxReturnID As Integer? = Nothing
    Public Property InclSpouse_IsNo As Boolean? = Nothing
    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
    Public Property VersionNo As Integer? = Nothing


    ''' <summary>
    ''' Footer buttons. The constructor gives all three a height of 29 and DefaultTabStop False, and
    ''' marks only Save and Delete as data actions.
    ''' </summary>
    Public Property MainSaveButton As Button
    Public Property MainCancelButton As Button
    Public Property MainDeleteButton As Button

    ''' <summary>
    ''' Each input is paired with a _Label property that holds its caption, and the constructor puts
    ''' every label in the same security group as its input.
    ''' </summary>
    Public Property BankAccountNoTextBox_Label As Label
    Public Property BankAccountNoTextBox As NonMaskedTextBox
    Public Property BankNameTextBox_Label As Label
    Public Property BankNameTextBox As NonMaskedTextBox
    Public Property CountryIDComboBox_Label As Label
    Public Property CountryIDComboBox As ComboBox
    Public Property CurrencyIDComboBox_Label As Label
    Public Property CurrencyIDComboBox As ComboBox
    Public Property InterestAmtTextBox_Label As Label
    Public Property InterestAmtTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property PriorYearInterestAmtUSDTextBox_Label As Label
    Public Property PriorYearInterestAmtUSDTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property TaxAmtTextBox_Label As Label
    Public Property TaxAmtTextBox As MaskedNumericTextBox(Of Decimal)
    Public Property TSJTypeIDComboBox_Label As Label
    Public Property TSJTypeIDComboBox As ComboBox

    ''' <summary>
    ''' Creates the controls in a fixed sequence: header labels, then buttons, then each input
    ''' followed by its label. Each input gets its limits, the security group and a design
    ''' permission type, and a new field needs the same steps to match the others.
    ''' </summary>
    Public Sub New(configuration As Configuration)
      Me._cfg = configuration

      '(find-deep-any-regex HeaderPanelTitleLabel "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.HeaderPanelTitleLabel = New Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14.0!, False, False),
                .ForeColor = Color.White,
                .Caption = "Non-US Bank Interest"}

      '(find-deep-any-regex HeaderPanelSubTitleLabel  "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.HeaderPanelSubTitleLabel = New Label With {
                .Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12.0!, False, False),
                .ForeColor = Color.Yellow}

      '(find-deep-any-regex MainCancelButton "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.MainCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False}

      '(find-deep-any-regex MainSaveButton   "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False}
      ' Save gets the security group; Close, created just above, is given none.
      Me.MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      '(find-deep-any-regex MainDeleteButton "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.MainDeleteButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Delete",
                .Height = 29,
                .DefaultTabStop = False}
      ' Delete shares the same group as Save, so the two data actions carry identical permission
      ' settings.
      Me.MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

      '(find-deep-any-regex BankAccountNoTextBox "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.BankAccountNoTextBox = New NonMaskedTextBox With {
                .Name = "BankAccountNoTextBox",
                .MaxLength = 29,
                .Height = 23}
      ' The account number is optional, with no IsRequired and no asterisk on its label, and
      ' MaxLength caps it at 29 characters.
      Me.BankAccountNoTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' Inputs are given DesignPermissionType Hidden; the prior-year amount below is the only
      ' input set to Optional instead.
      Me.BankAccountNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

      '(find-deep-any-regex BankAccountNoTextBox_Label      "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.BankAccountNoTextBox_Label = New Label With {
                .Caption = "Bank Account No:"}
      ' Labels get the security group but no DesignPermissionType, unlike their inputs.
      Me.BankAccountNoTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      '(find-deep-any-regex BankNameTextBox "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.BankNameTextBox = New NonMaskedTextBox With {
                .Name = "BankNameTextBox",
                .IsRequired = True,
                .MaxLength = 100,
                .Height = 23}
      ' Bank name is required and capped at 100 characters, and the trailing asterisk on its label
      ' mirrors IsRequired = True.
      Me.BankNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Me.BankNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

      '(find-deep-any-regex BankNameTextBox_Label           "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.BankNameTextBox_Label = New Label With {
                .Caption = "Bank Name: *"}
      Me.BankNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      '(find-deep-any-regex CountryIDComboBox "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.CountryIDComboBox = New ComboBox With {
                .Name = "CountryIDComboBox",
                .IsRequired = True,
                .Height = 23}
      ' The country, currency and account holder combo boxes get only a name, IsRequired and
      ' height here; no list items are supplied in this class.
      Me.CountryIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Me.CountryIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

      '(find-deep-any-regex CountryIDComboBox_Label         "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.CountryIDComboBox_Label = New Label With {
                .Caption = "Country: *"}
      Me.CountryIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      '(find-deep-any-regex CurrencyIDComboBox "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.CurrencyIDComboBox = New ComboBox With {
                .Name = "CurrencyIDComboBox",
                .IsRequired = True,
                .Height = 23}
      Me.CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Me.CurrencyIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

      '(find-deep-any-regex CurrencyIDComboBox_Label        "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.CurrencyIDComboBox_Label = New Label With {
                .Caption = "Currency: *"}
      Me.CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      '(find-deep-any-regex InterestAmtTextBox "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.InterestAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "InterestAmtTextBox",
                .IsRequired = True,
                .MinValue = 0D,
                .MaxValue = 100000000000D,
                .MaxLength = 28,
                .FormatString = "n2",
                .Height = 23}
      ' Interest amount accepts 0 through 100,000,000,000. The "n2" format shows two decimals with
      ' group separators, so in a culture using commas and points, 1234.5 displays as 1,234.50.
      ' MaxLength 28 limits the typed text.
      Me.InterestAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Me.InterestAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

      '(find-deep-any-regex InterestAmtTextBox_Label        "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.InterestAmtTextBox_Label = New Label With {
                .Caption = "Interest Amt: *"}
      Me.InterestAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      '(find-deep-any-regex PriorYearInterestAmtUSDTextBox "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.PriorYearInterestAmtUSDTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "PriorYearInterestAmtUSDTextBox",
                .FormatString = "n2",
                .Height = 23}
      ' The prior-year USD amount sets no MinValue, MaxValue or MaxLength and is not required, so
      ' its limits are whatever the control uses by default.
      Me.PriorYearInterestAmtUSDTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      ' Optional here differs from the Hidden type given to every other input.
      Me.PriorYearInterestAmtUSDTextBox.ControlPermissions.DesignPermissionType = PermissionType.Optional

      '(find-deep-any-regex PriorYearInterestAmtUSDTextBox_Label        "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.PriorYearInterestAmtUSDTextBox_Label = New Label With {
                .Caption = "Interest Amt Prior Year Value (USD):"}
      ' Its caption has no asterisk, which matches the absence of IsRequired.
      Me.PriorYearInterestAmtUSDTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      '(find-deep-any-regex TaxAmtTextBox "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.TaxAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {
                .Name = "TaxAmtTextBox",
                .MinValue = 0D,
                .MaxValue = 100000000000D,
                .MaxLength = 28,
                .FormatString = "n2",
                .Height = 23}
      ' Tax withheld shares the interest amount's range, length and format but is not required, so
      ' its caption has no asterisk.
      Me.TaxAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Me.TaxAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

      '(find-deep-any-regex TaxAmtTextBox_Label             "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.TaxAmtTextBox_Label = New Label With {
                .Caption = "Tax Withheld:"}
      Me.TaxAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

      '(find-deep-any-regex TSJTypeIDComboBox "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.TSJTypeIDComboBox = New ComboBox With {
                .Name = "TSJTypeIDComboBox",
                .IsRequired = True,
                .Height = 23}
      ' Required like country and currency, and shown under the caption "Account Holder: *".
      Me.TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
      Me.TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Hidden

      '(find-deep-any-regex TSJTypeIDComboBox_Label         "(^MaxLength|^MaxValue|^MinValue|FormatString|^DefaultTabStop|IsRequired|GridColumn_Width|Location)" 3)Main Screens.TaxInterest_NonUS.Editor.Fields.sexp
      Me.TSJTypeIDComboBox_Label = New Label With {
                .Caption = "Account Holder: *"}
      ' This is the last control set up; nothing else in this class changes these settings after
      ' construction.
      Me.TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

    End Sub

  End Class
End Namespace
