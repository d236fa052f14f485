' Builds, in one constructor, every control that a household-member edit screen needs: header
' labels, the Close, Save and Delete buttons, and an input control with a caption label for each
' editable member value. Each input control and its label join the "TDO Submissions" security
' group, as do Save and Delete, while Close stays outside it. The controls are only created and
' configured here and are exposed through properties for the screen to place and use. Nullable
' properties such as TaxHouseholdID, TaxReturnID and VersionNo carry screen context and start as
' Nothing until something assigns them.
Imports TELRAREL.Common.WinForms.Forms
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Security


Namespace TaxHousehold.Editor
''' <summary>
''' Implements IFields only for the three header labels. The buttons and input controls are plain
''' public properties outside the interface.
''' </summary>
Public Class Fields
	Implements IFields

	''' <summary>
	''' Holds the configuration passed to the constructor and is read-only after construction.
	''' </summary>
	Private ReadOnly _cfg As Configuration


	''' <summary>
	''' Creates the fields used to edit a Tax Household member
	''' </summary>
	Public Sub New(configuration As Configuration)
		_cfg = configuration
	

		' The title gets a fixed caption. The subtitle below it gets a font and colour but no
		' caption here.
		HeaderPanelTitleLabel = New Label With {.Font = StyleHelper.GetFont(14, False, False), .ForeColor = Color.White, .Caption = "Household Member"}
		HeaderPanelSubTitleLabel = New Label With {.Font = StyleHelper.GetFont(12, False, False), .ForeColor = Color.Yellow}

		' Close is the only button given a Name. Unlike Save and Delete, it is not flagged as a
		' data action and has no security group.
		MainCancelButton = New Button With {.Name = "CancelButton", .Caption = "&Close", .Height = 29, .DefaultTabStop = False}

		' Save and Delete share the security group used by every input control, so permission over
		' data changes follows that one group.
		MainSaveButton = New Button With {.IsDataAction = True, .Caption = "&Save", .Height = 29, .DefaultTabStop = False}
		MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

		MainDeleteButton = New Button With {.IsDataAction = True, .Caption = "&Delete", .Height = 29, .DefaultTabStop = False}
		MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

											' Both date pickers take the same range, 1900 to 2050.
											' CDate parses these strings by the current culture,
											' but day and month are both 01, so they read the same
											' in either order. The format shows a two-digit day,
											' an abbreviated month name and a four-digit year.
											EndDateDatePicker = New DatePicker With { _
											 .Name = "EndDateDatePicker", _
											 .MinValue = CDate("01/01/1900"), _
											 .MaxValue = CDate("01/01/2050"), _
											 .FormatString = "dd MMM yyyy", _
											 .Height = 23}
		' DesignPermissionType Normal is set on each input control but never on a label; labels
		' get only the SecurityGroup.
		EndDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
		EndDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Normal
		EndDateDatePicker_Label = New Label With {.Caption = "End Date:"}
		EndDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
		' Each required input is paired with a label ending in "*". Other Relationship and both
		' dates are optional and carry no star, so a change to IsRequired should be matched in the
		' label caption.
		FirstNameTextBox = New NonMaskedTextBox With { _
											  .Name = "FirstNameTextBox", _
											 .IsRequired = True, _
											 .MaxLength = 50, _
											 .Height = 23}
		FirstNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
		FirstNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Normal
		FirstNameTextBox_Label = New Label With {.Caption = "First Name: *"}
		FirstNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
		' An integer box limited to 0 through 2,000,000,000, which fits within Integer. The "n0"
		' format shows group separators and no decimals, so 1500 displays as 1,500 under a culture
		' that groups with commas.
		HouseholdDaysTextBox = New MaskedNumericTextBox(Of Integer) With { _
											  .Name = "HouseholdDaysTextBox", _
											 .IsRequired = True, _
											 .MinValue = 0, _
											 .MaxValue = 2000000000, _
											 .MaxLength = 9, _
											 .FormatString = "n0", _
											 .Height = 23}
		HouseholdDaysTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
		HouseholdDaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.Normal
		HouseholdDaysTextBox_Label = New Label With {.Caption = "No of Days: *"}
		HouseholdDaysTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
		LastNameTextBox = New NonMaskedTextBox With { _
											  .Name = "LastNameTextBox", _
											 .IsRequired = True, _
											 .MaxLength = 50, _
											 .Height = 23}
		LastNameTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
		LastNameTextBox.ControlPermissions.DesignPermissionType = PermissionType.Normal
		LastNameTextBox_Label = New Label With {.Caption = "Last Name: *"}
		LastNameTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
		' This is the only optional free-text field, and it allows 100 characters against the 50
		' of the name boxes.
		OtherRelationshipTextTextBox = New NonMaskedTextBox With { _
											  .Name = "OtherRelationshipTextTextBox", _
											 .MaxLength = 100, _
											 .Height = 23}
		OtherRelationshipTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
		OtherRelationshipTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.Normal
		OtherRelationshipTextTextBox_Label = New Label With {.Caption = "Other Relationship:"}
		OtherRelationshipTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
		StartDateDatePicker = New DatePicker With { _
											 .Name = "StartDateDatePicker", _
											 .MinValue = CDate("01/01/1900"), _
											 .MaxValue = CDate("01/01/2050"), _
											 .FormatString = "dd MMM yyyy", _
											 .Height = 23}
		StartDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
		StartDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.Normal
		StartDateDatePicker_Label = New Label With {.Caption = "Start Date:"}
		StartDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
		' No items are added to either combo box here; both are only created, marked required and
		' secured.
		TaxRelationshipIDComboBox = New ComboBox With { _
											  .Name = "TaxRelationshipIDComboBox", _
											 .IsRequired = True, _
											 .Height = 23}
		TaxRelationshipIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
		TaxRelationshipIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Normal
		TaxRelationshipIDComboBox_Label = New Label With {.Caption = "Relationship Type: *"}
		TaxRelationshipIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
		' Configured exactly like TaxRelationshipIDComboBox: required, the same height, and the
		' same security group and permission type.
		TSJTypeIDComboBox = New ComboBox With { _
											  .Name = "TSJTypeIDComboBox", _
											 .IsRequired = True, _
											 .Height = 23}
		TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
		TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.Normal
		TSJTypeIDComboBox_Label = New Label With {.Caption = "Household Member of: *"}
		TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"
											
	End Sub

	''' <summary>
	''' Gets or sets the AppScreenID for this Screen
	''' </summary>
	Public Property AppScreenID As Integer? = 4157


	''' <summary>
	''' Gets or sets the HeaderPanelTitleLabel for this Screen
	''' </summary>
	Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel


	''' <summary>
	''' Gets or sets the HeaderPanelSubTitleLabel for this Screen
	''' </summary>
	Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel

	''' <summary>
	''' Gets or sets the HeaderPanelUserInfoLabel for this Screen
	''' </summary>
	Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

	''' <summary>
	''' Gets or sets the MainSaveButton for this Screen
	''' </summary>
	Public Property MainSaveButton As Button

	''' <summary>
	''' Gets or sets the MainCancelButton for this Screen
	''' </summary>
	Public Property MainCancelButton As Button

	''' <summary>
	''' Gets or sets the MainDeleteButton for this Screen
	''' </summary>
	Public Property MainDeleteButton As Button

	''' <summary>
	''' Gets or sets the HasProformaData for this Screen
	''' </summary>
	Public Property HasProformaData As Boolean? = Nothing

	''' <summary>
	''' Gets or sets the HouseholdMemberName for this Screen
	''' </summary>
	Public Property HouseholdMemberName As String = Nothing

	''' <summary>
	''' Gets or sets the TaxHouseholdID for this Screen
	''' </summary>
	Public Property TaxHouseholdID As Integer? = Nothing

	''' <summary>
	''' Gets or sets the TaxReturnID for this Screen
	''' </summary>
	Public Property TaxReturnID As Integer? = Nothing

	''' <summary>
	''' Gets or sets the InclSpouse_IsNo for this Screen
	''' </summary>
	Public Property InclSpouse_IsNo As Boolean? = Nothing

	''' <summary>
	''' Gets or sets the TaxReturnStatusID_IsFinal for this Screen
	''' </summary>
	Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing

	''' <summary>
	''' Gets or sets the VersionNo for this Screen
	''' </summary>
	Public Property VersionNo As Integer? = Nothing

	''' <summary>
	''' Each input control has a matching _Label property that is created beside it in the
	''' constructor, so adding or renaming a field means keeping that pair in step.
	''' </summary>
	Public Property EndDateDatePicker As DatePicker
	Public Property EndDateDatePicker_Label As Label
	Public Property FirstNameTextBox As NonMaskedTextBox
	Public Property FirstNameTextBox_Label As Label
	Public Property HouseholdDaysTextBox As MaskedNumericTextBox(Of Integer)
	Public Property HouseholdDaysTextBox_Label As Label
	Public Property LastNameTextBox As NonMaskedTextBox
	Public Property LastNameTextBox_Label As Label
	Public Property OtherRelationshipTextTextBox As NonMaskedTextBox
	Public Property OtherRelationshipTextTextBox_Label As Label
	Public Property StartDateDatePicker As DatePicker
	Public Property StartDateDatePicker_Label As Label
	Public Property TaxRelationshipIDComboBox As ComboBox
	Public Property TaxRelationshipIDComboBox_Label As Label
	Public Property TSJTypeIDComboBox As ComboBox
	Public Property TSJTypeIDComboBox_Label As Label

End Class
End Namespace
