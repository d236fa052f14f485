' Builds and configures the controls for a rental property and income editor: header labels, the
' Close, Save, Delete and address-edit buttons, and an input control plus caption label for each
' data field. Only the constructor creates these instances, so every control property is Nothing
' until it has run. Each field control and label, and the Save, Delete and address buttons, is
' assigned to the "TDO Submissions" security group. Field controls also get a design permission
' type, either EditableEnabled or EditableReadOnly. The remaining properties hold record
' identifiers and state flags as nullable values, and nothing in the constructor sets them.
Imports RalnoRo.WinForms.Interfaces

Imports RalnoRo.WinForms.Controls
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.Buttons
Imports RalnoRo.WinForms.Controls.DateTimePickers
Imports RalnoRo.WinForms.Controls.ComboBoxes
Imports RalnoRo.WinForms.Controls.TextBoxes

Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.WinForms.Security

Namespace TaxProperty.Editor
	''' <summary>
	''' Holds the screen's controls and state as settable properties, so the constructor's defaults
	''' can be replaced after construction. Only the three header labels are declared through
	''' IFields.
	''' </summary>
	Public Class Fields
		Implements IFields

		''' <summary>
		''' Set once in the constructor from its argument and, being ReadOnly, never reassigned
		''' afterwards.
		''' </summary>
		Private ReadOnly _cfg As Configuration

#Region "Properties"

		''' <summary>
		''' The constructor creates the title and subtitle labels, but not HeaderPanelUserInfoLabel,
		''' which stays Nothing until something assigns it.
		''' </summary>
		Public Property HeaderPanelTitleLabel As Label Implements IFields.HeaderPanelTitleLabel
		Public Property HeaderPanelSubTitleLabel As Label Implements IFields.HeaderPanelSubTitleLabel
		Public Property HeaderPanelUserInfoLabel As Label Implements IFields.HeaderPanelUserInfoLabel

		''' <summary>
		''' The only state property with a non-Nothing default; the initializer runs on every
		''' construction, before the constructor body.
		''' </summary>
		Public Property AppScreenID As Integer? = 4159

		''' <summary>
		''' Save and Delete are marked IsDataAction and placed in the security group, while Cancel
		''' is neither.
		''' </summary>
		Public Property MainSaveButton As Button
		Public Property MainCancelButton As Button
		Public Property MainDeleteButton As Button

		''' <summary>
		''' Created with a "&gt;&gt;" caption, Name "EditAddress" and height 23, which matches the
		''' field controls rather than the 29-pixel main buttons.
		''' </summary>
		Public Property Main_EditAddressButton As Button

		''' <summary>
		''' Nullable Booleans keep three states, so Nothing can be told apart from an explicit
		''' False. Any code that reads them has to handle Nothing, because a plain Boolean
		''' conversion would fail or hide the difference.
		''' </summary>
		Public Property HasProformaData As Boolean? = Nothing
		Public Property PrevConvertToRentDate As Date? = Nothing
		Public Property PropertyAddressID As Integer? = Nothing
		Public Property PropertyShortAddress As String = Nothing
		''' <summary>
		''' These identifier properties start as Nothing; a Nothing ID is therefore distinct from
		''' any stored key, including 0.
		''' </summary>
		Public Property TaxPropertyID As Integer? = Nothing
		Public Property TaxReturnID As Integer? = Nothing
		Public Property CountryID_IsUK As Boolean? = Nothing
		Public Property HasBeenRented As Boolean? = Nothing
		''' <summary>
		''' Stored independently: nothing here derives it from HasBeenRented and HasProformaData, so
		''' code that changes either of those must also update this flag to keep them consistent.
		''' </summary>
		Public Property HasBeenRentedAndNoProformaData As Boolean? = Nothing
		Public Property InclSpouse_IsNo As Boolean? = Nothing
		Public Property IsVersion1 As Boolean? = Nothing
		Public Property TaxReturnStatusID_IsFinal As Boolean? = Nothing
		Public Property VersionNo As Integer? = Nothing

#Region "Field Properties"

		''' <summary>
		''' Each field has a control and a matching _Label property. The constructor builds them in
		''' pairs, with the control first and its label second.
		''' </summary>
		Public Property ConvertToRentDateDatePicker_Label As Label
		Public Property ConvertToRentDateDatePicker As DatePicker
		Public Property CurrencyIDComboBox_Label As Label
		Public Property CurrencyIDComboBox As ComboBox
		Public Property CurrentValueTextBox_Label As Label
		Public Property CurrentValueTextBox As MaskedNumericTextBox(Of Decimal)
		Public Property EverRentedYNAnswerIDComboBox_Label As Label
		Public Property EverRentedYNAnswerIDComboBox As ComboBox
		Public Property LandValueTextBox_Label As Label
		Public Property LandValueTextBox As MaskedNumericTextBox(Of Decimal)
		Public Property OtherIncomeAmtTextBox_Label As Label
		Public Property OtherIncomeAmtTextBox As MaskedNumericTextBox(Of Decimal)
		Public Property OtherRelationshipTextTextBox_Label As Label
		Public Property OtherRelationshipTextTextBox As NonMaskedTextBox
		Public Property OwnershipPercentTextBox_Label As Label
		Public Property OwnershipPercentTextBox As MaskedNumericTextBox(Of Decimal)
		Public Property PriorYearOtherIncomeAmtUSDTextBox_Label As Label
		Public Property PriorYearOtherIncomeAmtUSDTextBox As MaskedNumericTextBox(Of Decimal)
		Public Property PriorYearRentAmtUSDTextBox_Label As Label
		Public Property PriorYearRentAmtUSDTextBox As MaskedNumericTextBox(Of Decimal)
		Public Property PropertyExpenseDocYNAnswerIDComboBox_Label As Label
		Public Property PropertyExpenseDocYNAnswerIDComboBox As ComboBox
		Public Property PropertyExpenseYNAnswerIDComboBox_Label As Label
		Public Property PropertyExpenseYNAnswerIDComboBox As ComboBox
		Public Property PropertyImprovementYNAnswerIDComboBox_Label As Label
		Public Property PropertyImprovementYNAnswerIDComboBox As ComboBox
		Public Property PurchaseDateDatePicker_Label As Label
		Public Property PurchaseDateDatePicker As DatePicker
		Public Property PurchasePriceTextBox_Label As Label
		Public Property PurchasePriceTextBox As MaskedNumericTextBox(Of Decimal)
		Public Property RentAmtTextBox_Label As Label
		Public Property RentAmtTextBox As MaskedNumericTextBox(Of Decimal)
		Public Property RentDaysTextBox_Label As Label
		Public Property RentDaysTextBox As MaskedNumericTextBox(Of Integer)
		Public Property ResidentDaysTextBox_Label As Label
		Public Property ResidentDaysTextBox As MaskedNumericTextBox(Of Integer)
		Public Property SharedOwnershipYNAnswerIDComboBox_Label As Label
		Public Property SharedOwnershipYNAnswerIDComboBox As ComboBox
		Public Property TaxRelationshipIDComboBox_Label As Label
		Public Property TaxRelationshipIDComboBox As ComboBox
		Public Property TSJTypeIDComboBox_Label As Label
		Public Property TSJTypeIDComboBox As ComboBox

		Public Property PropertyFullAddressTextBox_Label As Label
		Public Property PropertyFullAddressTextBox As NonMaskedTextBox


#End Region

#End Region

		''' <summary>
		''' Builds every control in a fixed pattern: create the control with name, limits, format
		''' and height, assign its security group and design permission type, then create its label
		''' and assign the same group. Labels never receive a design permission type.
		''' </summary>
		Public Sub New(ByVal configuration As Configuration)
			_cfg = configuration

			' The title's caption is fixed here, while the subtitle's caption is left unset in the
			' constructor.
			HeaderPanelTitleLabel = New Label() With {
					.Font = StyleHelper.GetFont(14, False, False),
					.ForeColor = Color.White,
					.Caption = "Rental Property and Income"
			}

			HeaderPanelSubTitleLabel = New Label() With {
					.Font = StyleHelper.GetFont(12, False, False),
					.ForeColor = Color.Yellow
			}

			' Name is "CancelButton" even though the property is MainCancelButton, and Save and
			' Delete set no Name at all. The ampersand in each caption marks the access-key
			' letter, following WinForms text convention.
			MainCancelButton = New Button() With {
					.Name = "CancelButton",
					.Caption = "&Close",
					.Height = 29,
					.DefaultTabStop = False
			}

			' DefaultTabStop is False on all three main buttons, and their height is 29 rather
			' than the 23 used for fields.
			MainSaveButton = New Button() With {
					.IsDataAction = True,
					.Caption = "&Save",
					.Height = 29,
					.DefaultTabStop = False
			}

			' The security group is set after the With block, through the button's
			' ControlPermissions object, rather than as an initializer member.
			MainSaveButton.ControlPermissions.SecurityGroup = "TDO Submissions"

			MainDeleteButton = New Button() With {
					.IsDataAction = True,
					.Caption = "&Delete",
					.Height = 29,
					.DefaultTabStop = False
			}

			MainDeleteButton.ControlPermissions.SecurityGroup = "TDO Submissions"

			Main_EditAddressButton = New Button() With {
				 .Caption = ">>",
				 .Name = "EditAddress",
				 .Height = 23,
				 .IsDataAction = True
			}

			Main_EditAddressButton.ControlPermissions.SecurityGroup = "TDO Submissions"



#Region "Fields"

			' CType converts the string using the current culture's date order. Because day and
			' month are both 01, "01/01/1900" yields 1 January under either day-first or
			' month-first reading, and the same holds for 2050. The "dd MMM yyyy" format shows a
			' date such as 5 March 2020 as "05 Mar 2020".
			ConvertToRentDateDatePicker = New DatePicker() With {
					.Name = "ConvertToRentDateDatePicker",
					.MinValue = CType("01/01/1900", Date),
					.MaxValue = CType("01/01/2050", Date),
					.FormatString = "dd MMM yyyy",
					.Height = 23
			}

			ConvertToRentDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
			' EditableEnabled is used for all editable inputs; only the two prior-year amount
			' boxes and the full address box get EditableReadOnly.
			ConvertToRentDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			ConvertToRentDateDatePicker_Label = New Label() With {
					.Caption = "Convert To Rent Date:"
			}

			ConvertToRentDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			' IsRequired is set on six inputs: Currency, the expense-document answer, Property
			' Improvement, Resident Days, Ownership Shared and Property Owned By. Their labels
			' carry a trailing "*" in the caption.
			CurrencyIDComboBox = New ComboBox() With {
				 .Name = "CurrencyIDComboBox",
				 .IsRequired = True,
				 .Height = 23
			}

			CurrencyIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			CurrencyIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			CurrencyIDComboBox_Label = New Label() With {
					.Caption = "Currency: *"
			}

			CurrencyIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			' The Decimal amount boxes share the range 0 to 100000000000 and MaxLength 28. With
			' format "n2", the upper bound displays as "100,000,000,000.00" in a culture that uses
			' comma grouping, which is 18 characters.
			CurrentValueTextBox = New MaskedNumericTextBox(Of Decimal)() With {
					.Name = "CurrentValueTextBox",
					.MinValue = 0,
					.MaxValue = 100000000000D,
					.MaxLength = 28,
					.FormatString = "n2",
					.Height = 23
			}

			CurrentValueTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			CurrentValueTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			CurrentValueTextBox_Label = New Label() With {
					.Caption = "FMV Value At Conversion:"
			}

			CurrentValueTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			' No IsRequired here, so this yes/no answer can be left empty while the required combo
			' boxes cannot.
			EverRentedYNAnswerIDComboBox = New ComboBox() With {
				 .Name = "EverRentedYNAnswerIDComboBox",
				 .Height = 23
			}

			EverRentedYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			EverRentedYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			EverRentedYNAnswerIDComboBox_Label = New Label() With {
					.Caption = "Ever Rented?:"
			}

			EverRentedYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			LandValueTextBox = New MaskedNumericTextBox(Of Decimal)() With {
					.Name = "LandValueTextBox",
					.MinValue = 0,
					.MaxValue = 100000000000D,
					.MaxLength = 28,
					.FormatString = "n2",
					.Height = 23
			}

			LandValueTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			LandValueTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			' The caption marks the land value as optional, and its box has no IsRequired, unlike
			' the starred fields.
			LandValueTextBox_Label = New Label() With {
					.Caption = "Land Value (optional):"
			}

			LandValueTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			OtherIncomeAmtTextBox = New MaskedNumericTextBox(Of Decimal)() With {
					.Name = "OtherIncomeAmtTextBox",
					.MinValue = 0,
					.MaxValue = 100000000000D,
					.MaxLength = 28,
					.FormatString = "n2",
					.Height = 23
			}

			OtherIncomeAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			OtherIncomeAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			OtherIncomeAmtTextBox_Label = New Label() With {
					.Caption = "Other Income:"
			}

			OtherIncomeAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			' A free-text box limited to 255 characters, with no numeric mask or format.
			OtherRelationshipTextTextBox = New NonMaskedTextBox() With {
					.Name = "OtherRelationshipTextTextBox",
					.MaxLength = 255,
					.Height = 23
			}

			OtherRelationshipTextTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			OtherRelationshipTextTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			OtherRelationshipTextTextBox_Label = New Label() With {
					.Caption = "Other Relationship:"
			}

			OtherRelationshipTextTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			' The range is 0 to 1, not 0 to 100. The standard .NET "p2" format multiplies by 100,
			' so a stored 0.25 displays as "25.00 %" (the exact spacing depends on culture) and 1
			' displays as 100.00 %.
			OwnershipPercentTextBox = New MaskedNumericTextBox(Of Decimal)() With {
					.Name = "OwnershipPercentTextBox",
					.MinValue = 0,
					.MaxValue = 1D,
					.MaxLength = 28,
					.FormatString = "p2",
					.Height = 23
			}

			OwnershipPercentTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			OwnershipPercentTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			OwnershipPercentTextBox_Label = New Label() With {
					.Caption = "Ownership (%):"
			}

			OwnershipPercentTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			' Unlike the editable amounts, the prior-year USD boxes set no MinValue, MaxValue or
			' MaxLength; only the "n2" format and height apply.
			PriorYearOtherIncomeAmtUSDTextBox = New MaskedNumericTextBox(Of Decimal)() With {
				 .Name = "PriorYearOtherIncomeAmtUSDTextBox",
				 .FormatString = "n2",
				 .Height = 23
			}

			PriorYearOtherIncomeAmtUSDTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			' EditableReadOnly is the design permission type for these display-only prior-year
			' values, not EditableEnabled.
			PriorYearOtherIncomeAmtUSDTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditableReadOnly

			PriorYearOtherIncomeAmtUSDTextBox_Label = New Label() With {
					.Caption = "Other Income Prior Year Value (USD):"
			}

			PriorYearOtherIncomeAmtUSDTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			PriorYearRentAmtUSDTextBox = New MaskedNumericTextBox(Of Decimal)() With {
				 .Name = "PriorYearRentAmtUSDTextBox",
				 .FormatString = "n2",
				 .Height = 23
			}

			PriorYearRentAmtUSDTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			PriorYearRentAmtUSDTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditableReadOnly

			PriorYearRentAmtUSDTextBox_Label = New Label() With {
					.Caption = "Rental Income Prior Year Value (USD):"
			}

			PriorYearRentAmtUSDTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			' The name describes a document answer, and the caption asks about uploading a rental
			' details document. Because this box is required, it must be answered even when Rental
			' Expenses is left empty.
			PropertyExpenseDocYNAnswerIDComboBox = New ComboBox() With {
				 .Name = "PropertyExpenseDocYNAnswerIDComboBox",
				 .IsRequired = True,
				 .Height = 23
			}

			PropertyExpenseDocYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			PropertyExpenseDocYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			PropertyExpenseDocYNAnswerIDComboBox_Label = New Label() With {
					.Caption = "Upload Rental Details Doc?: *"
			}

			PropertyExpenseDocYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			PropertyExpenseYNAnswerIDComboBox = New ComboBox() With {
				 .Name = "PropertyExpenseYNAnswerIDComboBox",
				 .Height = 23
			}

			PropertyExpenseYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			PropertyExpenseYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			PropertyExpenseYNAnswerIDComboBox_Label = New Label() With {
					.Caption = "Rental Expenses?:"
			}

			PropertyExpenseYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			PropertyImprovementYNAnswerIDComboBox = New ComboBox() With {
				 .Name = "PropertyImprovementYNAnswerIDComboBox",
				 .IsRequired = True,
				 .Height = 23
			}

			PropertyImprovementYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			PropertyImprovementYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			PropertyImprovementYNAnswerIDComboBox_Label = New Label() With {
					.Caption = "Property Improvement?: *"
			}

			PropertyImprovementYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			' Uses the same 1900 to 2050 bounds and "dd MMM yyyy" format as the convert-to-rent
			' date picker.
			PurchaseDateDatePicker = New DatePicker() With {
					.Name = "PurchaseDateDatePicker",
					.MinValue = CType("01/01/1900", Date),
					.MaxValue = CType("01/01/2050", Date),
					.FormatString = "dd MMM yyyy",
					.Height = 23
			}

			PurchaseDateDatePicker.ControlPermissions.SecurityGroup = "TDO Submissions"
			PurchaseDateDatePicker.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			PurchaseDateDatePicker_Label = New Label() With {
					.Caption = "Purchase Date:"
			}

			PurchaseDateDatePicker_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			PurchasePriceTextBox = New MaskedNumericTextBox(Of Decimal)() With {
					.Name = "PurchasePriceTextBox",
					.MinValue = 0,
					.MaxValue = 100000000000D,
					.MaxLength = 28,
					.FormatString = "n2",
					.Height = 23
			}

			PurchasePriceTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			PurchasePriceTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			PurchasePriceTextBox_Label = New Label() With {
					.Caption = "Purchase Price:"
			}

			PurchasePriceTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			RentAmtTextBox = New MaskedNumericTextBox(Of Decimal)() With {
					.Name = "RentAmtTextBox",
					.MinValue = 0,
					.MaxValue = 100000000000D,
					.MaxLength = 28,
					.FormatString = "n2",
					.Height = 23
			}

			RentAmtTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			RentAmtTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			RentAmtTextBox_Label = New Label() With {
					.Caption = "Rental Income:"
			}

			RentAmtTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			' The day counts use Integer with format "n0", so no decimals are shown. For example,
			' 365 displays as "365", and 1234 as "1,234" in a culture that uses comma grouping.
			RentDaysTextBox = New MaskedNumericTextBox(Of Integer)() With {
					.Name = "RentDaysTextBox",
					.MinValue = 0,
					.MaxValue = 2000000000,
					.MaxLength = 9,
					.FormatString = "n0",
					.Height = 23
			}

			RentDaysTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			RentDaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			RentDaysTextBox_Label = New Label() With {
					.Caption = "Rented Days:"
			}

			RentDaysTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			' The same as Rented Days, except that IsRequired is True, which gives it the starred
			' label.
			ResidentDaysTextBox = New MaskedNumericTextBox(Of Integer)() With {
					.Name = "ResidentDaysTextBox",
					.IsRequired = True,
					.MinValue = 0,
					.MaxValue = 2000000000,
					.MaxLength = 9,
					.FormatString = "n0",
					.Height = 23
			}

			ResidentDaysTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			ResidentDaysTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			ResidentDaysTextBox_Label = New Label() With {
					.Caption = "Resident Days: *"
			}

			ResidentDaysTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			SharedOwnershipYNAnswerIDComboBox = New ComboBox() With {
				 .Name = "SharedOwnershipYNAnswerIDComboBox",
				 .IsRequired = True,
				 .Height = 23
			}

			SharedOwnershipYNAnswerIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			SharedOwnershipYNAnswerIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			SharedOwnershipYNAnswerIDComboBox_Label = New Label() With {
					.Caption = "Ownership Shared?: *"
			}

			SharedOwnershipYNAnswerIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			TaxRelationshipIDComboBox = New ComboBox() With {
				 .Name = "TaxRelationshipIDComboBox",
				 .Height = 23
			}

			TaxRelationshipIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			TaxRelationshipIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			TaxRelationshipIDComboBox_Label = New Label() With {
					.Caption = "Relationship Type:"
			}

			TaxRelationshipIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			TSJTypeIDComboBox = New ComboBox() With {
				 .Name = "TSJTypeIDComboBox",
				 .IsRequired = True,
				 .Height = 23
			}

			TSJTypeIDComboBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			TSJTypeIDComboBox.ControlPermissions.DesignPermissionType = PermissionType.EditableEnabled

			TSJTypeIDComboBox_Label = New Label() With {
					.Caption = "Property Owned By: *"
			}

			TSJTypeIDComboBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

			' IsMultiLine is set but the height stays 23, the same as the single-line fields.
			PropertyFullAddressTextBox = New NonMaskedTextBox() With {
				 .Name = "PropertyFullAddressTextBox",
				 .IsMultiLine = True,
				 .Height = 23
			}

			PropertyFullAddressTextBox.ControlPermissions.SecurityGroup = "TDO Submissions"
			' Read-only here, so the address is not typed into this box. The separate
			' Main_EditAddressButton is the only other address control created in this class.
			PropertyFullAddressTextBox.ControlPermissions.DesignPermissionType = PermissionType.EditableReadOnly

			PropertyFullAddressTextBox_Label = New Label() With {
					.Caption = "Property Address *:"
			}

			PropertyFullAddressTextBox_Label.ControlPermissions.SecurityGroup = "TDO Submissions"

#End Region
		End Sub

	End Class
End Namespace
