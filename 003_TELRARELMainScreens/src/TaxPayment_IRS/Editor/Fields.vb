' Builds the controls and header labels for an IRS tax payment editor and exposes them as
' properties, next to nullable values that describe the record being edited. The constructor
' creates each control and sets its caption, font, size, required flag, value range and display
' format. Every data-entry control and its label is tied to the "TDO Submissions" security group.
' Only the input controls also get the NotVisible design permission type. The header title gets a
' fixed caption, while the subtitle and user-info labels are left for other code to fill or
' assign.
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports TELRAREL.Common
Namespace TaxPayment_IRS.Editor

    Public Class Fields
        Implements IFields

        ''' <summary>
        ''' The configuration is stored once. ReadOnly means only this constructor can set it.
        ''' </summary>
        Private ReadOnly _cfg As Configuration

        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' The title has a fixed caption. The subtitle is styled but has no caption, so its
            ' text must be set later.
            HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = System.Drawing.Color.White, .Caption = "IRS Tax Payment"}
            HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = System.Drawing.Color.Yellow}

            ' Close gets no security group, unlike Save and Delete. Only Save and Delete are
            ' flagged IsDataAction.
            MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
            MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
            MainDeleteButton = New Button() With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
            MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            'Full ComboBox for PaymentBasisType
            PaymentBasisTypeIDComboBox = New ComboBox() With {.Name = "PaymentBasisTypeIDComboBox", .Height = 23}
            PaymentBasisTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            ' The input control gets the NotVisible design permission type, but its label gets
            ' only the security group.
            PaymentBasisTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible
            PaymentBasisTypeIDComboBox_Label = New Label() With {.Caption = "Reason for Payment:"}
            PaymentBasisTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            'Support for TaxAmt
            TaxAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "TaxAmtTextBox", .IsRequired = True, .MinValue = 0D, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
            ' Amounts run from 0 to 100,000,000,000, and the field is required. The .NET "n2"
            ' format shows two decimals with group separators, so 1234.5 displays as 1,234.50 in
            ' an English culture.
            TaxAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TaxAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible
            TaxAmtTextBox_Label = New Label() With {.Caption = "Tax Amt: *"}
            TaxAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            'Support for TaxDate
            TaxDateDatePicker = New DatePicker With {.Name = "TaxDateDatePicker", .IsRequired = True, .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
            ' CDate parses these bounds with the current culture. Day and month are both 01, so
            ' each bound gives the same date whether the culture reads day-first or month-first.
            TaxDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            TaxDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible
            TaxDateDatePicker_Label = New Label() With {.Caption = "Tax Payment Date: *"}
            TaxDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
            'Full ComboBox for TSJType
            TSJTypeIDComboBox = New ComboBox() With {.Name = "TSJTypeIDComboBox", .IsRequired = True, .Height = 23}
            ' Paid For is required, but Reason for Payment is not. The asterisks in the label
            ' captions match the controls that set IsRequired.
            TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.NotVisible
            TSJTypeIDComboBox_Label = New Label() With {.Caption = "Paid For: *"}
            TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

        End Sub

        'Headers
        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
        'General Controls Setup
        Public Property AppScreenID As Integer? = 4972
        '----- Buttons
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button
        '----- TaxPaymentID
        Public Property TaxPaymentID As Integer? = Nothing
        ''' <summary>
        ''' These context values start as Nothing, so "not yet known" stays distinct from zero or
        ''' False until a caller assigns them.
        ''' </summary>
        Public Property TaxReturnID As Integer? = Nothing
        Public Property InclSpouse_IsNo As Boolean? = Nothing
        ''' <summary>
        ''' As nullable Booleans these flags have three states, and Nothing must not be read as
        ''' False.
        ''' </summary>
        Public Property IsVersion2OrGreater As Boolean? = Nothing
        Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
        Public Property VersionNo As Integer? = Nothing
        '----- PaymentBasisTypeID
        Public Property PaymentBasisTypeIDComboBox_Label As Label
        Public Property PaymentBasisTypeIDComboBox As ComboBox
        '----- TaxAmt
        Public Property TaxAmtTextBox_Label As Label
        Public Property TaxAmtTextBox As MaskedNumericTextBox(Of Decimal)
        '----- TaxDate
        Public Property TaxDateDatePicker_Label As Label
        Public Property TaxDateDatePicker As DatePicker
        '----- TSJType
        Public Property TSJTypeIDComboBox_Label As Label
        Public Property TSJTypeIDComboBox As ComboBox

    End Class

End Namespace
