Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace TaxAdvanceChildTaxCredit.Editor
''' <summary>
''' Holds the controls and values of the Advance Child Tax Credit editor, exposed through IFields.
''' The constructor builds each control and sets its permissions, but HeaderPanelUserInfoLabel is
''' never assigned here and stays Nothing after construction.
''' </summary>
Public Class Fields
	Implements IFields

	Private ReadOnly _cfg As Configuration

	Sub New(configuration As Configuration)
		_cfg = configuration

		'Header Panel
		'------------
		HeaderPanelTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Advance Child Tax Credit"}
		' No caption is assigned to the subtitle here, only its font and colour.
		HeaderPanelSubTitleLabel = New Labels.Label() With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}
		' Save, Delete and both data fields are tied to the "TDO Submissions" security group.
		Dim cancelButton As New Buttons.Button() With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False} : MainCancelButton = cancelButton
		Dim saveButton As New Buttons.Button() With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False} : MainSaveButton = saveButton
		MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
		Dim deleteButton As New Buttons.Button() With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False} : MainDeleteButton = deleteButton
		MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

		'Main Panel Controls
		'-------------------
		Dim amountTextBox As New TextBoxes.MaskedNumericTextBox(Of Decimal) With {.Name = "CreditAmtTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23} : CreditAmtTextBox = amountTextBox
		CreditAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
		' Both data fields get the same security group and ReadOnly design permission, while their
		' labels get only the security group.
		CreditAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
		' The trailing asterisk matches IsRequired on the text box.
		CreditAmtTextBox_Label = New Labels.Label() With {.Caption = "Amount Received (USD): *"}
		CreditAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
		' Both bounds are 1 January whether read day-first or month-first.
		Dim datePicker As New DateTimePickers.DatePicker() With {.Name = "CreditDateDatePicker", .IsRequired = True, .MinValue = "01/01/1900", .MaxValue = "01/01/2050", .FormatString = "dd MMM yyyy", .Height = 23} : CreditDateDatePicker = datePicker
		CreditDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
		CreditDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
		CreditDateDatePicker_Label = New Labels.Label() With {.Caption = "Date Received: *"}
		CreditDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
	End Sub

	'Header Panel
	'------------
	Public Property HeaderPanelTitleLabel As Labels.Label Implements IFields.HeaderPanelTitleLabel
	Public Property HeaderPanelSubTitleLabel As Labels.Label Implements IFields.HeaderPanelSubTitleLabel
	Public Property HeaderPanelUserInfoLabel As Labels.Label Implements IFields.HeaderPanelUserInfoLabel
	''' <summary>
	''' Unlike every other nullable property here, AppScreenID starts with a value instead of
	''' Nothing.
	''' </summary>
	Public Property AppScreenID As Integer? = 4825
	Public Property MainSaveButton As Buttons.Button
	Public Property MainCancelButton As Buttons.Button
	Public Property MainDeleteButton As Buttons.Button

	'Fields
	'------
	Public Property ClientID As Integer? = Nothing 'Calculated from CreditID - for screen only
	''' <summary>
	''' The record, return and client IDs start as Nothing and are not set anywhere in this class.
	''' </summary>
	Public Property TaxAdvanceChildTaxCreditID As Integer? = Nothing
	Public Property TaxReturnID As Integer? = Nothing
	''' <summary>
	''' Stays Nothing until the first refresh sets it. Main_Save never sends it.
	''' </summary>
	Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
	Public Property CreditAmtTextBox_Label As Labels.Label
	Public Property CreditAmtTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
	Public Property CreditDateDatePicker_Label As Labels.Label
	Public Property CreditDateDatePicker As DateTimePickers.DatePicker

End Class
End Namespace
