' Defines the controls and context values for the alimony-paid editor screen. The constructor
' builds the header labels, the Save, Close and Delete buttons, and each input control together
' with its caption label. It tags almost every control with the "TDO Submissions" security group.
' Input controls also get a design permission type. The nullable context properties (client,
' record IDs, flags, version) start as Nothing and are filled in outside this class before the
' screen uses them.
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DataGrids
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security
Imports TELRAREL.Common
Imports TELRAREL.Common.DAL.Framework
Imports TELRAREL.Common.Helpers
Imports Newtonsoft.Json

Namespace TaxAlimony_Paid.Editor

    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Configuration handed to the constructor; being ReadOnly, it can only be assigned there.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        ''' <summary>
        ''' Defaults to a fixed screen number, while every other context value starts as Nothing so
        ''' "not yet known" stays distinct from 0 or False.
        ''' </summary>
        Public Property AppScreenID As Integer? = 4946
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button
        Public Property ClientID As Integer? = Nothing
        ''' <summary>
        ''' Tri-state flag: Nothing means the answer has not been loaded yet, not False.
        ''' </summary>
        Public Property HasProformaData As Boolean? = Nothing
        Public Property TaxAlimonyID As Integer? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property InclSpouse_IsNo As Boolean? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        Public Property VersionNo As Integer? = Nothing

        Public Sub New(configuration As Configuration)
            _cfg = configuration

            ' Only the title gets a caption here; the subtitle is styled but left without text, so
            ' its caption must be set later.
            HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "Alimony Paid"}
            HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}

            ' The Close button is neither a data action nor tied to the security group, unlike
            ' Save and Delete.
            MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            ' Save and Delete are both marked as data actions and placed in the same security
            ' group, so they are governed by the same permissions as the inputs.
            MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Required date limited to 1900 through 2050 (the "01/01" strings read the same
            ' whichever of day or month comes first), shown as two-digit day, abbreviated month
            ' name and four-digit year.
            AgreementDateDatePicker = New DatePicker With {.Name = "AgreementDateDatePicker", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
            AgreementDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' Each required input uses ReadOnly as its design permission type, whereas the
            ' prior-year box below uses Visible.
            AgreementDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            ' A trailing "*" in a caption marks a control that has IsRequired set.
            AgreementDateDatePicker_Label = New Label With {.Caption = "Agreement Date: *"}
            AgreementDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Accepts 0 up to 100,000,000,000, and "n2" shows two decimals with group separators,
            ' so 1234.5 appears as 1,234.50.
            AlimonyAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "AlimonyAmtTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
            AlimonyAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            AlimonyAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            AlimonyAmtTextBox_Label = New Label With {.Caption = "Alimony Amount: *"}
            AlimonyAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            CurrencyIDComboBox = New ComboBox With {.Name = "CurrencyIDComboBox", .IsRequired = True, .Height = 23}
            CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CurrencyIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            CurrencyIDComboBox_Label = New Label With {.Caption = "Currency: *"}
            CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' Unlike the other amount, this box sets no IsRequired and no bounds, and its caption
            ' has no "*".
            PriorYearAlimonyAmtUSDTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "PriorYearAlimonyAmtUSDTextBox", .FormatString = "n2", .Height = 23}
            PriorYearAlimonyAmtUSDTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            PriorYearAlimonyAmtUSDTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
            PriorYearAlimonyAmtUSDTextBox_Label = New Label With {.Caption = "Alimony Amount Prior Year Value (USD):"}
            PriorYearAlimonyAmtUSDTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' MaxLength 11 leaves room for nine digits plus two separators.
            SocialSecurityNoTextBox = New NonMaskedTextBox With {.Name = "SocialSecurityNoTextBox", .IsRequired = True, .MaxLength = 11, .Height = 23}
            SocialSecurityNoTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            SocialSecurityNoTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            SocialSecurityNoTextBox_Label = New Label With {.Caption = "Recipient's SSN: *"}
            SocialSecurityNoTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The combo boxes get no items here; their lists come from the cached selections
            ' tracked in SCREENDATA.
            TSJTypeIDComboBox = New ComboBox With {.Name = "TSJTypeIDComboBox", .IsRequired = True, .Height = 23}
            TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
            TSJTypeIDComboBox_Label = New Label With {.Caption = "Paid By: *"}
            TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        End Sub

        ''' <summary>
        ''' Each control and its "_Label" share a name prefix, and both are created by the
        ''' constructor above.
        ''' </summary>
        Public Property AgreementDateDatePicker_Label As Label
        Public Property AgreementDateDatePicker As DatePicker
        Public Property AlimonyAmtTextBox_Label As Label
        Public Property AlimonyAmtTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property CurrencyIDComboBox_Label As Label
        Public Property CurrencyIDComboBox As ComboBox
        Public Property PriorYearAlimonyAmtUSDTextBox_Label As Label
        ''' <summary>
        ''' Same type as AlimonyAmtTextBox, only written with its full namespace.
        ''' </summary>
        Public Property PriorYearAlimonyAmtUSDTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
        Public Property SocialSecurityNoTextBox_Label As Label
        Public Property SocialSecurityNoTextBox As NonMaskedTextBox
        Public Property TSJTypeIDComboBox_Label As Label
        Public Property TSJTypeIDComboBox As ComboBox
    End Class
End Namespace
