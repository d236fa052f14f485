' Creates and holds every control and bound value of the IRS consent editor. Controller,
' DataBinder and the business logic all reach the controls through this one object. The
' constructor sets captions, fonts, heights and lengths, and puts each data control, its label and
' the save button in the same security group. The date box has View permission, while the names
' and the consent answer have Edit permission. Alongside the controls, the class keeps the loaded
' row's ClientID, TaxReturnID, final-status flag and VersionNo.
Option Explicit On
Option Infer Off
Option Strict On

Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Security
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_IRSConsent2.Editor
Public Class Fields
	Implements IFields

#Region " Constructor "
	Private ReadOnly _cfg As Configuration

	Public Sub New(configuration As Configuration)
		_cfg = configuration

		' The title has a fixed caption in white 14-point text. The subtitle is yellow 12-point
		' text, and no caption is set for it here.
		HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14.0F, False, False), .ForeColor = Color.White, .Caption = "IRS Consent 2"}
		HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12.0F, False, False), .ForeColor = Color.Yellow}

		' The close button is named "CancelButton" and its Click goes to the business logic's
		' CancelButton_Click. Only the save button among the two buttons is put in the security
		' group, and it is flagged IsDataAction.
		MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
		MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
		MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

		' The format string shows a two-digit day, an abbreviated month name and a four-digit
		' year.
		IRSConsent2DateTimeTextBox = New MaskedDateTimeTextBox(Of Date?) With {.Name = "IRSConsent2DateTimeTextBox", .FormatString = "dd MMM yyyy", .Height = 23}
		IRSConsent2DateTimeTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
		' View permission matches DataBinder, which loads this value but never passes it to Save.
		IRSConsent2DateTimeTextBox.ControlPermissions.DesignPermissionType = PermissionType.View
		IRSConsent2DateTimeTextBox_Label = New Label With {.Caption = "Date:"}
		IRSConsent2DateTimeTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

		' MaxLength 50 limits what can be typed in each name box; Main_Save sends the Value
		' converted with CStr.
		IRSConsent2FirstNameTextBox = New NonMaskedTextBox With {.Name = "IRSConsent2FirstNameTextBox", .MaxLength = 50, .Height = 23}
		IRSConsent2FirstNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
		IRSConsent2FirstNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
		IRSConsent2FirstNameTextBox_Label = New Label With {.Caption = "First Name:"}
		IRSConsent2FirstNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

		IRSConsent2LastNameTextBox = New NonMaskedTextBox With {.Name = "IRSConsent2LastNameTextBox", .MaxLength = 50, .Height = 23}
		IRSConsent2LastNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
		IRSConsent2LastNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
		IRSConsent2LastNameTextBox_Label = New Label With {.Caption = "Last Name:"}
		IRSConsent2LastNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

		' No items are set here; RefreshControls fills the combo from the YNAnswer list on every
		' refresh.
		IRSConsent2YNAnswerIDComboBox = New ComboBox With {.Name = "IRSConsent2YNAnswerIDComboBox", .Height = 23}
		IRSConsent2YNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
		IRSConsent2YNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Edit
		' Every label shares its control's security group so that the two are grouped together.
		IRSConsent2YNAnswerIDComboBox_Label = New Label With {.Caption = "Consent?:"}
		IRSConsent2YNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
	End Sub
#End Region

#Region " Fields "
	Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
	Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
	Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

	Public Property AppScreenID As Integer? = 5358


	Public Property MainSaveButton As Button
	Public Property MainCancelButton As Button

	''' <summary>
	''' These hold row keys and status rather than controls: RefreshControls fills them from the
	''' cached row, and Main_Save replaces TaxReturnID with the saved row's id.
	''' </summary>
	Public Property ClientID As Integer? = Nothing
	Public Property TaxReturnID As Integer? = Nothing
	''' <summary>
	''' Starts as Nothing, but RefreshControls always sets it to False or to the stored value before
	''' the screen is used.
	''' </summary>
	Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
	Public Property VersionNo As Integer? = Nothing
	'********************************************************
	Public Property IRSConsent2DateTimeTextBox_Label As Label
	Public Property IRSConsent2DateTimeTextBox As MaskedDateTimeTextBox(Of Date?)
	Public Property IRSConsent2FirstNameTextBox_Label As Label
	Public Property IRSConsent2FirstNameTextBox As NonMaskedTextBox
	Public Property IRSConsent2LastNameTextBox_Label As Label
	Public Property IRSConsent2LastNameTextBox As NonMaskedTextBox
	Public Property IRSConsent2YNAnswerIDComboBox_Label As Label
	Public Property IRSConsent2YNAnswerIDComboBox As ComboBox

#End Region 'Properties

End Class
End Namespace
