' Builds and holds the controls and state for the US state tax payment or refund editor. The
' constructor creates the header labels, the Close, Save and Delete buttons, and a label plus
' input for each of six data fields, then puts most of them in one security group. The nullable
' properties start as Nothing, so an unset value can be told apart from False or zero. The class
' only creates and exposes these objects and does not position, fill or save them.
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Interfaces

Namespace TaxPayment_USState.Editor
Public Class Fields
	Implements IFields

	Private ReadOnly _cfg As Configuration

	''' <summary>
	''' The three header labels are the only members exposed through IFields; the buttons, state
	''' values and field controls are plain public properties.
	''' </summary>
	Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
	Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
	Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
	''' <summary>
	''' Unlike the nullable state values below, this one starts with a value instead of Nothing.
	''' </summary>
	Public Property AppScreenID As Integer? = 4973
	Public Property MainSaveButton As RalnoRo.WinForms.Controls.Buttons.Button
	Public Property MainCancelButton As RalnoRo.WinForms.Controls.Buttons.Button
	Public Property MainDeleteButton As RalnoRo.WinForms.Controls.Buttons.Button

	''' <summary>
	''' Each of these starts as Nothing, so code that reads them must handle the unset case
	''' separately; a Boolean? that is Nothing is neither True nor False.
	''' </summary>
	Public Property TaxPaymentID As Integer? = Nothing
	Public Property TaxReturnID As Integer? = Nothing
	Public Property InclSpouse_IsNo As Boolean? = Nothing
	Public Property IsVersion2OrGreater As Boolean? = Nothing
	Public Property TaxPaymentTypeID_IsPayment As Boolean? = Nothing
	Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
	Public Property VersionNo As Integer? = Nothing


	Public Property PaymentBasisTypeIDComboBox_Label As Label
	Public Property PaymentBasisTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
	Public Property TaxAmtTextBox_Label As Label
	Public Property TaxAmtTextBox As RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal)
	Public Property TaxDateDatePicker_Label As Label
	Public Property TaxDateDatePicker As RalnoRo.WinForms.Controls.DateTimePickers.DatePicker
	Public Property TaxPaymentTypeIDComboBox_Label As Label
	Public Property TaxPaymentTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
	Public Property TSJTypeIDComboBox_Label As Label
	Public Property TSJTypeIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox
	Public Property USStateIDComboBox_Label As Label
	Public Property USStateIDComboBox As RalnoRo.WinForms.Controls.ComboBoxes.ComboBox

	Sub New(configuration As Configuration)
		_cfg = configuration

		HeaderPanelTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
				.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White,
				.Caption = "US State Tax Payment or Refund"
		    }
		' The subtitle gets a font and colour but no caption, and HeaderPanelUserInfoLabel is
		' never created in this constructor, so it stays Nothing until something assigns it.
		HeaderPanelSubTitleLabel = New RalnoRo.WinForms.Controls.Labels.Label With {
			.Font = RalnoRo.WinForms.Helpers.StyleHelper.GetFont(12, False, False),
			.ForeColor = Color.Yellow
		}

		' Close is the only main button that has a Name and lacks both IsDataAction and a security
		' group, so it has none of the settings that mark Save and Delete as data actions.
		MainCancelButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
			.Name = "CancelButton",
			.Caption = "&Close",
			.Height = 29,
			.DefaultTabStop = False
		}

		MainSaveButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
			.IsDataAction = True,
			.Caption = "&Save",
			.Height = 29,
			.DefaultTabStop = False
		}
		MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

		MainDeleteButton = New RalnoRo.WinForms.Controls.Buttons.Button() With {
			.IsDataAction = True,
			.Caption = "&Delete",
			.Height = 29,
			.DefaultTabStop = False
		}
		MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

        ' Each input gets a Name, height 23, the shared security group and a Hidden design
        ' permission type; its label gets the same group but no permission type.
        PaymentBasisTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "PaymentBasisTypeIDComboBox", .Height = 23}
        PaymentBasisTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        PaymentBasisTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        ' A trailing asterisk in a caption matches IsRequired on its control: Tax Amt, Tax Payment
        ' Date, Paid For and US State are required, while Reason for Payment and Payment or Refund
        ' are not.
        PaymentBasisTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Reason for Payment:"}
        PaymentBasisTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' Amounts are limited to the range 0 to 100000000000 and use the standard n2 format, which
        ' shows two decimals with group separators, so 1234.5 displays as 1,234.50 under a
        ' comma-and-point culture.
        TaxAmtTextBox = New RalnoRo.WinForms.Controls.TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "TaxAmtTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
        TaxAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        TaxAmtTextBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        TaxAmtTextBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Tax Amt: *"}
        TaxAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        ' The date range limits are given as strings, and dates display as a two-digit day, an
        ' abbreviated month name and a four-digit year.
        TaxDateDatePicker = New RalnoRo.WinForms.Controls.DateTimePickers.DatePicker With {.Name = "TaxDateDatePicker", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23}
        TaxDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
        TaxDateDatePicker.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        TaxDateDatePicker_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Tax Payment Date: *"}
        TaxDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        TaxPaymentTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "TaxPaymentTypeIDComboBox", .Height = 23}
        TaxPaymentTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        TaxPaymentTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        TaxPaymentTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Payment or Refund?:"}
        TaxPaymentTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        TSJTypeIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "TSJTypeIDComboBox", .IsRequired = True, .Height = 23}
        TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        TSJTypeIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "Paid For: *"}
        TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
        USStateIDComboBox = New RalnoRo.WinForms.Controls.ComboBoxes.ComboBox With {.Name = "USStateIDComboBox", .IsRequired = True, .Height = 23}
        USStateIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
        USStateIDComboBox.ControlPermissions.DesignPermissionType = RalnoRo.WinForms.Security.PermissionType.Hidden
        USStateIDComboBox_Label = New RalnoRo.WinForms.Controls.Labels.Label With {.Caption = "US State: *"}
        USStateIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
    End Sub

End Class
End Namespace
