' Builds and holds the controls of a non-US employer editor screen, along with nullable values
' describing the record being edited. The constructor creates each header label, action button,
' input control and input label with its caption, size, required flag and limits. It puts every
' button except Close, and every input and its label, in the "TDO Submissions" security group.
' Inputs also get a design permission type. Other code reads the controls and values through the
' public properties. The record values start as Nothing, and this class gives them no other value.
Imports TELRAREL.Common
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security

Namespace TaxEmployer.Editor

	Public Class Fields : Implements IFields


		''' <summary>
		''' Holds the configuration passed to the constructor; being ReadOnly, it can only be
		''' assigned there.
		''' </summary>
		Private ReadOnly _cfg As Configuration

		''' <summary>
		''' Each control is created before its ControlPermissions is touched, because the
		''' permissions are reached through the new instance. Reversing that order would dereference
		''' Nothing. HeaderPanelUserInfoLabel is not created here and stays Nothing until a caller
		''' assigns it.
		''' </summary>
		Public Sub New(configuration As Configuration)
			_cfg = configuration

			' header panel
			HeaderPanelTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(14, False, False),
				.ForeColor = Color.White,
				.Caption = "Non-US Employer"
			}
			' The subtitle gets only its font and colour here, so it shows no text until a caption
			' is set.
			HeaderPanelSubTitleLabel = New Label With {
				.Font = StyleHelper.GetFont(12, False, False),
				.ForeColor = Color.Yellow
			}

			' data main buttons
			MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}
			' Save and Delete are flagged as data actions and put in the security group, unlike
			' Close, which has neither.
			MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
			MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"
			MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
			MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

			' buttons
			Main_EditEmployerAddressButton = New Button With {.Caption = ">>", .Name = "EditEmployerAddress", .Height = 23, .IsDataAction = True}
			Main_EditEmployerAddressButton.ControlPermissions.SecurityGroup = "TDO Submissions"


			' Required combo boxes and text boxes show a trailing asterisk in their label caption.
			' The two date pickers and Other Description are not flagged required and have no
			' asterisk.
			DefaultCurrencyIDComboBox = New ComboBox With {.Name = "DefaultCurrencyIDComboBox", .IsRequired = True, .Height = 23}
			DefaultCurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			DefaultCurrencyIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			DefaultCurrencyIDComboBox_Label = New Label With {
				.Caption = "Default Currency: *"
			}
			DefaultCurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			' The name is limited to 100 characters; Other Description below allows only 50.
			EmployerNameTextBox = New NonMaskedTextBox With {.Name = "EmployerNameTextBox", .IsRequired = True, .MaxLength = 100, .Height = 23}
			EmployerNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			EmployerNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			EmployerNameTextBox_Label = New Label With {
				.Caption = "Employer Name: *"
			}
			EmployerNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			EmployerTypeIDComboBox = New ComboBox With {.Name = "EmployerTypeIDComboBox", .IsRequired = True, .Height = 23}
			EmployerTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			EmployerTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			EmployerTypeIDComboBox_Label = New Label With {
				.Caption = "Employer Type: *"
			}
			EmployerTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"


			' Both day and month in these CDate literals are 01, so they parse to 1 January
			' whichever order the culture reads. Dates run from 1 Jan 1900 to 1 Jan 2050 and
			' display as, for example, "05 Mar 2021".
			EmploymentEndDateDatePicker = New DatePicker With {.Name = "EmploymentEndDateDatePicker", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}
			EmploymentEndDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
			EmploymentEndDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			EmploymentEndDateDatePicker_Label = New Label With {
				.Caption = "Employment End Date:"
			}
			EmploymentEndDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
			' Uses the same range and format as the end date picker, and neither picker here
			' limits one date against the other.
			EmploymentStartDateDatePicker = New DatePicker With {.Name = "EmploymentStartDateDatePicker", .MinValue = CDate("01/01/1900"), .MaxValue = CDate("01/01/2050"), .FormatString = "dd MMM yyyy", .Height = 23}

			EmploymentStartDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
			EmploymentStartDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			EmploymentStartDateDatePicker_Label = New Label With {
				.Caption = "Employment Start Date:"
			}
			EmploymentStartDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			' This box is neither required nor starred, unlike the employer type combo it sits
			' beside.
			OtherEmployerTypeNameTextBox = New NonMaskedTextBox With {.Name = "OtherEmployerTypeNameTextBox", .MaxLength = 50, .Height = 23}
			OtherEmployerTypeNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			OtherEmployerTypeNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			OtherEmployerTypeNameTextBox_Label = New Label With {
				.Caption = "Other Description:"
			}
			OtherEmployerTypeNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			TSJTypeIDComboBox = New ComboBox With {.Name = "TSJTypeIDComboBox", .IsRequired = True, .Height = 23}
			TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.ReadWrite
			TSJTypeIDComboBox_Label = New Label With {
				.Caption = "Employer of: *"
			}
			TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
			' This is the only input given ReadOnly as its design permission type; every other
			' input is ReadWrite. It is also the only multi-line input, yet it is created at the
			' same height of 23.
			EmployerFullAddressTextBox = New NonMaskedTextBox With {.Name = "EmployerFullAddressTextBox", .IsRequired = True, .IsMultiLine = True, .Height = 23}
			EmployerFullAddressTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			EmployerFullAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.ReadOnly
			EmployerFullAddressTextBox_Label = New Label With {
				.Caption = "Employer Address: *"
			}
			EmployerFullAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

		End Sub

#Region "IFields"
		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

		''' <summary>
		''' Starts at a fixed screen identifier; being Integer?, a caller can also set it to
		''' Nothing.
		''' </summary>
		Public Property AppScreenID As Integer? = 4332


		Public Property MainSaveButton As Button
		Public Property MainCancelButton As Button
		Public Property MainDeleteButton As Button
		Public Property Main_EditEmployerAddressButton As Button
#End Region

#Region "Employer data"
		''' <summary>
		''' All record values start as Nothing, so an unloaded value is distinguishable from False
		''' or zero. HasNoProformaData and HasProformaData are separate flags that this class does
		''' not keep consistent with each other.
		''' </summary>
		Public Property EmployerAddressID As Integer? = Nothing
		Public Property HasNoProformaData As Boolean? = Nothing
		Public Property HasProformaData As Boolean? = Nothing
		Public Property TaxEmployerID As Integer? = Nothing
		Public Property TaxReturnID As Integer? = Nothing
		Public Property InclSpouse_IsNo As Boolean? = Nothing
		Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
		Public Property VersionNo As Integer? = Nothing

		''' <summary>
		''' These control properties are settable, so replacing a control after construction
		''' discards the security group, permission type and limits the constructor applied to it.
		''' </summary>
		Public Property DefaultCurrencyIDComboBox_Label As Label
		Public Property DefaultCurrencyIDComboBox As ComboBox
		Public Property EmployerNameTextBox_Label As Label
		Public Property EmployerNameTextBox As NonMaskedTextBox
		Public Property EmployerTypeIDComboBox_Label As Label
		Public Property EmployerTypeIDComboBox As ComboBox
		Public Property EmploymentEndDateDatePicker_Label As Label
		Public Property EmploymentEndDateDatePicker As DatePicker
		Public Property EmploymentStartDateDatePicker_Label As Label
		Public Property EmploymentStartDateDatePicker As DatePicker
		Public Property OtherEmployerTypeNameTextBox_Label As Label
		Public Property OtherEmployerTypeNameTextBox As NonMaskedTextBox
		Public Property TSJTypeIDComboBox_Label As Label
		Public Property TSJTypeIDComboBox As ComboBox
		Public Property EmployerFullAddressTextBox_Label As Label
		Public Property EmployerFullAddressTextBox As NonMaskedTextBox

#End Region
	End Class
End Namespace
