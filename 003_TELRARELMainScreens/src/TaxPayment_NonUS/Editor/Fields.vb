' Builds every control for the Non-US tax payment editor up front and exposes them as properties,
' some through IFields, so the screen can place and bind them without creating any itself. The
' constructor sets each control's look, validation limits and access rules. Each input and its
' label go into the "TDO Submissions" security group, and each input also gets an Edit design
' permission. Required inputs pair IsRequired with a caption ending in "*", so changing one means
' changing the other. The record-state properties start as Nothing, so an unset value stays
' distinct from zero or False.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.TextBoxes

Namespace TaxPayment_NonUS.Editor

    Public Class Fields
        Implements IFields

        Private ReadOnly _cfg As Configuration

        ''' <summary>
        ''' Creates every control-backed property except HeaderPanelUserInfoLabel, so they are
        ''' non-Nothing as soon as the object exists. The configuration is only stored.
        ''' </summary>
        Public Sub New(ByVal configuration As Configuration)
            _cfg = configuration

            ' The title caption is fixed here. The subtitle below gets a font and colour but no
            ' caption, so it shows nothing until a caption is assigned.
            HeaderPanelTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(14, False, False),
                .ForeColor = Color.White,
                .Caption = "Non-US Tax Payment or Refund"
            }

            HeaderPanelSubTitleLabel = New Label With {
                .Font = StyleHelper.GetFont(12, False, False),
                .ForeColor = Color.Yellow
            }

            ' Close gets no security group. Save and Delete below are flagged as data actions and
            ' tied to "TDO Submissions".
            MainCancelButton = New Button With {
                .Name = "CancelButton",
                .Caption = "&Close",
                .Height = 29,
                .DefaultTabStop = False
            }

            MainSaveButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Save",
                .Height = 29,
                .DefaultTabStop = False
            }
            MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

            MainDeleteButton = New Button With {
                .IsDataAction = True,
                .Caption = "&Delete",
                .Height = 29,
                .DefaultTabStop = False
            }
            MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"


            'ComboBoxes
            CountryIDComboBox = New ComboBox With {.Name = "CountryIDComboBox", .IsRequired = True, .Height = 23}
            CountryIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CountryIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            CountryIDComboBox_Label = New Label With {.Caption = "Country: *"}
            CountryIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            CurrencyIDComboBox = New ComboBox With {.Name = "CurrencyIDComboBox", .IsRequired = True, .Height = 23}
            CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            CurrencyIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            CurrencyIDComboBox_Label = New Label With {.Caption = "Currency: *"}
            CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The amount is limited to the range 0 to 100000000000, so negative values are out of
            ' range. The "n2" format shows two decimals with group separators, so 1234.5 displays
            ' as 1,234.50 under a culture that uses commas and points.
            TaxAmtTextBox = New MaskedNumericTextBox(Of Decimal) With {.Name = "TaxAmtTextBox", .IsRequired = True, .MinValue = 0D, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
            TaxAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TaxAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            TaxAmtTextBox_Label = New Label With {.Caption = "Tax Amt: *"}
            TaxAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' The "dd MMM yyyy" format shows a two-digit day, an abbreviated month name and a
            ' four-digit year. The bounds are given as strings in day/month-ambiguous form, and
            ' the picker is left to interpret them.
            TaxDateDatePicker = New DatePicker With {.Name = "TaxDateDatePicker", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
            TaxDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
            TaxDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            TaxDateDatePicker_Label = New Label With {.Caption = "Tax Payment Date: *"}
            TaxDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            ' This is the only input without IsRequired, and its caption has no "*" to match.
            TaxPaymentTypeIDComboBox = New ComboBox With {.Name = "TaxPaymentTypeIDComboBox", .Height = 23}
            TaxPaymentTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TaxPaymentTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            TaxPaymentTypeIDComboBox_Label = New Label With {.Caption = "Payment or Refund?:"}
            TaxPaymentTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            TaxTypeIDComboBox = New ComboBox With {.Name = "TaxTypeIDComboBox", .IsRequired = True, .Height = 23}
            TaxTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TaxTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            TaxTypeIDComboBox_Label = New Label With {.Caption = "Tax Type: *"}
            TaxTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

            TSJTypeIDComboBox = New ComboBox With {.Name = "TSJTypeIDComboBox", .IsRequired = True, .Height = 23}
            TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
            TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Edit
            TSJTypeIDComboBox_Label = New Label With {.Caption = "Paid For: *"}
            TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


        End Sub


        Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
        Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
        ''' <summary>
        ''' Unlike the other two header labels, this one is not created by the constructor, so it is
        ''' Nothing until assigned.
        ''' </summary>
        Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

        Public Property AppScreenID As Integer? = 4162
        Public Property MainSaveButton As Button
        Public Property MainCancelButton As Button
        Public Property MainDeleteButton As Button


        ''' <summary>
        ''' Nullable so that "not loaded" (Nothing) is distinct from a real ID, False or a version
        ''' of zero.
        ''' </summary>
        Public Property TaxPaymentID As Integer? = Nothing
        Public Property TaxReturnID As Integer? = Nothing
        Public Property InclSpouse_IsNo As Boolean? = Nothing
        Public Property IsVersion2OrGreater As Boolean? = Nothing
        Public Property TaxReturnStatusID_IsFinal As  Boolean? = Nothing
        public Property VersionNo as Integer? = Nothing
        Public Property CountryIDComboBox_Label As Label
        Public Property CountryIDComboBox As ComboBox
        Public Property CurrencyIDComboBox_Label As Label
        Public Property CurrencyIDComboBox As ComboBox
        Public Property TaxAmtTextBox_Label As Label
        Public Property TaxAmtTextBox As MaskedNumericTextBox(Of Decimal)
        Public Property TaxDateDatePicker_Label As Label
        Public Property TaxDateDatePicker As DatePicker
        Public Property TaxPaymentTypeIDComboBox_Label As Label
        Public Property TaxPaymentTypeIDComboBox As ComboBox
        Public Property TaxTypeIDComboBox_Label As Label
        Public Property TaxTypeIDComboBox As ComboBox
        Public Property TSJTypeIDComboBox_Label As Label
        Public Property TSJTypeIDComboBox As ComboBox
    End Class
End Namespace
