' Builds the full control set for an expense editor screen: header labels, the close, save and
' delete buttons, an amount box and three required combo boxes, each paired with a caption label.
' The constructor creates and styles every control at once, so all of them exist as soon as the
' object does. The record-state properties (expense and return IDs, the final-status flag, the
' previous currency) start as Nothing for the calling screen to fill in. The configuration is only
' stored; the constructor does not read it.
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace TaxDependentExpense.Editor
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Kept from the constructor argument; nothing else in this class reads it.
		''' </summary>
		Private ReadOnly _cfg As Configuration


		'Form Level Field Declarations
		'HEADER PANEL
		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel
		''' <summary>
		''' A fixed default that a caller can overwrite, since the property is public and writable.
		''' </summary>
		Public Property AppScreenID As Integer? = 4160
		Public Property MainSaveButton As Button
		Public Property MainCancelButton As Button
		Public Property MainDeleteButton As Button

		Public Property TaxDependentExpenseFullName As String = Nothing
		Public Property TaxDependentExpenseID As Integer? = Nothing
		Public Property TaxReturnID As Integer? = Nothing
		''' <summary>
		''' Three-state: Nothing means the status has not been loaded yet, which is different from
		''' False.
		''' </summary>
		Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
		''' <summary>
		''' Starts as Nothing, so any code that compares a new currency against it must handle the
		''' case where no earlier value was recorded.
		''' </summary>
		Public Property PrevCurrencyID As Integer? = Nothing

		Public Property ExpenseAmtTextBox_Label As Label
		Public Property ExpenseAmtTextBox As MaskedNumericTextBox(Of Decimal)
		Public Property TaxDependentIDComboBox_Label As Label
		Public Property TaxDependentIDComboBox As ComboBox
		Public Property TaxDependentProviderIDComboBox_Label As Label
		Public Property TaxDependentProviderIDComboBox As ComboBox
		Public Property CurrencyIDComboBox_Label As Label
		Public Property CurrencyIDComboBox As ComboBox

		Public Sub New(configuration As Configuration)

			Me._cfg = configuration

			HeaderPanelTitleLabel = New Label() With {.Font = StyleHelper.GetFont(14F, False, False), .ForeColor = Color.White, .Caption = "Child Care Expense"}
			HeaderPanelSubTitleLabel = New Label() With {.Font = StyleHelper.GetFont(12F, False, False), .ForeColor = Color.Yellow}


			' The close button gets a Name but no security group, while the save and delete
			' buttons below get a group and no Name.
			MainCancelButton = New Button() With {.Name = "CancelButton", .Caption = "&" & "Close", .Height = 29, .DefaultTabStop = False}
			' Save and Delete are marked as data actions, and Cancel is not.
			MainSaveButton = New Button() With {.IsDataAction = True, .Caption = "&" & "Save", .Height = 29, .DefaultTabStop = False}
			MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
			MainDeleteButton = New Button() With {.IsDataAction = True, .Caption = "&" & "Delete", .Height = 29, .DefaultTabStop = False}
			MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

			' The value must lie between 0 and 100000000000. The "n2" format is the standard .NET
			' numeric format, so 1234.5 shows as "1,234.50" under an English culture.
			ExpenseAmtTextBox = New MaskedNumericTextBox(Of Decimal)() With {.Name = "ExpenseAmtTextBox", .IsRequired = True, .MinValue = 0, .MaxValue = 100000000000D, .MaxLength = 28, .FormatString = "n2", .Height = 23}
			ExpenseAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			' Each input control gets a design permission type of Visible, while its label gets
			' only the security group.
			ExpenseAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
			' The " *" suffix marks the field as required and matches IsRequired on its input; all
			' four inputs follow this pairing.
			ExpenseAmtTextBox_Label = New Label() With {.Caption = "Expense Amt:" & " *"}
			ExpenseAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			TaxDependentIDComboBox = New ComboBox() With {.Name = "TaxDependentIDComboBox", .IsRequired = True, .Height = 23}
			TaxDependentIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			TaxDependentIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
			TaxDependentIDComboBox_Label = New Label() With {.Caption = "Dependent:" & " *"}
			TaxDependentIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			TaxDependentProviderIDComboBox = New ComboBox() With {.Name = "TaxDependentProviderIDComboBox", .IsRequired = True, .Height = 23}
			TaxDependentProviderIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			TaxDependentProviderIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
			TaxDependentProviderIDComboBox_Label = New Label() With {.Caption = "Child Care Provider:" & " *"}
			TaxDependentProviderIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			CurrencyIDComboBox = New ComboBox() With {.Name = "CurrencyIDComboBox", .IsRequired = True, .Height = 23}
			CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			CurrencyIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Visible
			CurrencyIDComboBox_Label = New Label() With {.Caption = "Currency:" & " *"}
			CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
		End Sub
	End Class
End Namespace
