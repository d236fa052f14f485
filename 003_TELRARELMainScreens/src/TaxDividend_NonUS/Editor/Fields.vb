' Creates and holds the controls for a non-US dividend income editor: header labels,
' Close/Save/Delete buttons, and a captioned input control for each of country, currency, dividend
' amount, payer name, prior-year USD dividend amount, tax withheld and recipient. The constructor
' keeps the given configuration and builds every control it assigns up front, so those properties
' are populated as soon as the object exists. HeaderPanelUserInfoLabel is not assigned here and
' stays Nothing until set from outside. Save, Delete and every field control and its label are
' placed in the "TDO Submissions" security group. The nullable ID and flag properties start as
' Nothing and are never set by this class.
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Forms
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Managers
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common.DAL.DataWrapper
Imports TELRAREL.Common.Helpers
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Buttons
Imports TELRAREL.Common.Managers

Namespace TaxDividend_NonUS.Editor
Public Class Fields : Implements IFields

    ''' <summary>
    ''' Configuration supplied by the caller, kept read-only for the life of this field set.
    ''' </summary>
    Private ReadOnly _cfg As Configuration
    Sub New(ByVal configuration As Configuration)


        _cfg = configuration


        HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Non-US Dividend Income"}


        ' Unlike the title, the subtitle gets no caption here, so it shows nothing until one is
        ' assigned.
        HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}


        ' Close is the only button left out of the security group and not marked as a data action.
        MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}


        ' Save and Delete are both marked as data actions and share the same security group.
        MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
        MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"


        MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
        MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' Each required field pairs IsRequired with a label caption ending in an asterisk; the
        ' three combo boxes and the dividend and payer boxes follow this pattern.
        CountryIDComboBox = New ComboBox With {.Name = "CountryIDComboBox", .IsRequired = True, .Height = 23}
        CountryIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        CountryIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.All
        CountryIDComboBox_Label = New Label With {.Caption = "Country: *"}
        CountryIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        CurrencyIDComboBox = New ComboBox With {.Name = "CurrencyIDComboBox", .IsRequired = True, .Height = 23}
        CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        CurrencyIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.All
        CurrencyIDComboBox_Label = New Label With {.Caption = "Currency: *"}
        CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' Accepts 0 through 100,000,000,000. The "n2" format shows two decimals with group
        ' separators, so 1234.5 displays as "1,234.50" under an en-US culture.
        DividendAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "DividendAmtTextBox", .IsRequired = True, .MinValue = Decimal.Zero, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
        DividendAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        DividendAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.All
        DividendAmtTextBox_Label = New Label With {.Caption = "Dividend Amt: *"}
        DividendAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        PayerNameTextBox = New NonMaskedTextBox With {.Name = "PayerNameTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
        PayerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        PayerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.All
        PayerNameTextBox_Label = New Label With {.Caption = "Payer Name: *"}
        PayerNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' Only this field control gets View rather than All as its design permission type. It also
        ' sets no IsRequired, MinValue, MaxValue or MaxLength.
        PriorYearDividendAmtUSDTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "PriorYearDividendAmtUSDTextBox", .FormatString = "n2", .Height = 23}
        PriorYearDividendAmtUSDTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        PriorYearDividendAmtUSDTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
        PriorYearDividendAmtUSDTextBox_Label = New Label With {.Caption = "Dividend Amt Prior Year Value (USD):"}
        PriorYearDividendAmtUSDTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        ' Uses the same 0 to 100,000,000,000 range as the dividend amount but is not required,
        ' which matches the "(optional)" caption.
        TaxAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "TaxAmtTextBox", .MinValue = Decimal.Zero, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
        TaxAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        TaxAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.All
        TaxAmtTextBox_Label = New Label With {.Caption = "Tax Withheld (optional):"}
        TaxAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        TSJTypeIDComboBox = New ComboBox With {.Name = "TSJTypeIDComboBox", .IsRequired = True, .Height = 23}
        TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.All
        TSJTypeIDComboBox_Label = New Label With {.Caption = "Recipient: *"}
        TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
    End Sub


#Region "Form Propeties"

    ''' <summary>
    ''' Only the three header labels are bound to IFields members; the buttons and field controls
    ''' are plain public properties.
    ''' </summary>
    Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel

    Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

    Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel


    ''' <summary>
    ''' Defaults to a fixed screen identifier; callers can overwrite it because it is a writable
    ''' property.
    ''' </summary>
    Public Property AppScreenID As Integer? = 4884

    Public Property MainSaveButton As Button

    Public Property MainCancelButton As Button

    Public Property MainDeleteButton As Button

#End Region


#Region "Entity Supress Fields"

    ''' <summary>
    ''' A value of Nothing means the value has not been supplied; True or False only appear once
    ''' something assigns them.
    ''' </summary>
    Public Property ClientID As Integer? = Nothing

    Public Property HasProformaData As Boolean? = Nothing


    Public Property TaxDividendID As Integer? = Nothing

#End Region


#Region "Parent Entity Fields"

    Public Property TaxReturnID As Integer? = Nothing

    Public Property InclSpouse_IsNo As Boolean? = Nothing

#End Region


    Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing


    Public Property VersionNo As Integer? = Nothing


#Region "Fields Props"

    Public Property CountryIDComboBox_Label As Label

    Public Property CountryIDComboBox As ComboBox


    Public Property CurrencyIDComboBox_Label As Label

    Public Property CurrencyIDComboBox As ComboBox


    Public Property DividendAmtTextBox_Label As Label

    Public Property DividendAmtTextBox As MaskedNumericTextBox(Of Decimal)


    Public Property PayerNameTextBox_Label As Label

    Public Property PayerNameTextBox As NonMaskedTextBox


    Public Property PriorYearDividendAmtUSDTextBox_Label As Label

    Public Property PriorYearDividendAmtUSDTextBox As MaskedNumericTextBox(Of Decimal)


    Public Property TaxAmtTextBox_Label As Label

    Public Property TaxAmtTextBox As MaskedNumericTextBox(Of Decimal)


    Public Property TSJTypeIDComboBox_Label As Label

    Public Property TSJTypeIDComboBox As ComboBox

#End Region

End Class
End Namespace
