' Wires the marital-status editor's input controls to their change handlers and defines an
' immutable bundle of Boolean flags describing the editor's condition. Controller does all its
' work in its constructor: for each control exposed by the configuration's Fields it subscribes
' the control's click, text, selection or date event to the matching method on the configuration's
' BusinessLogic, so control then passes straight from the form to that business logic. Controller
' keeps no fields of its own; once built, only the delegates it registered link the controls to
' the handlers. State is a value type filled only through its constructor and is not referenced by
' Controller.
#Region " Imports "

Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports RalnoRo
Imports TELRAREL

#End Region

Namespace TaxReturn_MaritalStatus.Editor

	''' <summary>
	''' Being a Structure, each assignment copies all the flags, and a default State (Nothing) has
	''' every flag False. The read-only properties mean a State cannot change after construction; a
	''' new one must be built to reflect a different condition.
	''' </summary>
	Public Structure State

		''' <summary>
		''' Add and Edit are stored as two independent flags; nothing here stops both, or neither,
		''' from being True, so callers must keep them consistent.
		''' </summary>
		Public ReadOnly Property Add As Boolean

		Public ReadOnly Property Edit As Boolean

		Public ReadOnly Property HasNoSpouseNationalityCountry1ID As Boolean

		Public ReadOnly Property HasNoSpouseNationalityCountry2ID As Boolean

		Public ReadOnly Property HasNoSpouseNationalityTypeID As Boolean

		Public ReadOnly Property HasPrevYearMaritalStatusData As Boolean

		''' <summary>
		''' This flag and InclSpouseYNAnswerID_IsNotYes are not derived from each other, so a State
		''' can have both True at once; code reading them should not assume that one is the negation
		''' of the other.
		''' </summary>
		Public ReadOnly Property InclSpouseYNAnswerID_IsNotNo As Boolean

		Public ReadOnly Property InclSpouseYNAnswerID_IsNotYes As Boolean

		Public ReadOnly Property InclSpouseYNAnswerID_IsNotYes_SpouseNatTypeID_IsOther_SpouseGC_IsNotYes As Boolean

		''' <summary>
		''' IsNotProformaMaritalStatus and IsProformaMaritalStatus are passed in separately rather
		''' than one being computed from the other, so their agreement depends entirely on the
		''' caller.
		''' </summary>
		Public ReadOnly Property IsNotProformaMaritalStatus As Boolean

		Public ReadOnly Property IsNotValidNationality As Boolean

		Public ReadOnly Property IsProformaMaritalStatus As Boolean

		Public ReadOnly Property IsProformaMaritalStatusAndIsNotPlaceholderSpouseSocialSecurityNo As Boolean

		Public ReadOnly Property IsSpouseAmericanOrGCH As Boolean

		Public ReadOnly Property MaritalStatusID_IsNotMarried As Boolean

		Public ReadOnly Property MaritalStatusID_IsNotMarried_HasProforma As Boolean

		Public ReadOnly Property MaritalStatusID_IsNotOther As Boolean

		Public ReadOnly Property SpouseAmericanOrGreenCardYNAnswerID_IsNotYes As Boolean

		Public ReadOnly Property SpouseGreenCardYNAnswerID_IsNotYes_SpouseNationalityTypeID_IsOther As Boolean

		Public ReadOnly Property SpouseLivedUSYNAnswerID_IsNotYes As Boolean

		Public ReadOnly Property SpouseLivedWithID_IsNotPartYear As Boolean

		Public ReadOnly Property SpouseNationalityTypeID_IsAmerican As Boolean

		Public ReadOnly Property SpouseNationalityTypeID_IsNotOther As Boolean

		Public ReadOnly Property SpouseVisaTypeID_IsNotOther As Boolean

		Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

		''' <summary>
		''' The three version flags are likewise independent inputs; the structure holds no version
		''' number and cannot check that they agree.
		''' </summary>
		Public ReadOnly Property VersionNo_GreaterThan1 As Boolean

		Public ReadOnly Property VersionNo_LessThan4 As Boolean

		Public ReadOnly Property VersionNoEquals1 As Boolean

		''' <summary>
		''' Every parameter is a Boolean and they are positional, so swapping two adjacent arguments
		''' still compiles and silently sets the wrong flags; passing them as named arguments
		''' (Name:=value) guards against that.
		''' </summary>
		Public Sub New(
			  ByVal Add As Boolean,
			  ByVal Edit As Boolean,
			  ByVal HasNoSpouseNationalityCountry1ID As Boolean,
			  ByVal HasNoSpouseNationalityCountry2ID As Boolean,
			  ByVal HasNoSpouseNationalityTypeID As Boolean,
			  ByVal HasPrevYearMaritalStatusData As Boolean,
			  ByVal InclSpouseYNAnswerID_IsNotNo As Boolean,
			  ByVal InclSpouseYNAnswerID_IsNotYes As Boolean,
			  ByVal InclSpouseYNAnswerID_IsNotYes_SpouseNatTypeID_IsOther_SpouseGC_IsNotYes As Boolean,
			  ByVal IsNotProformaMaritalStatus As Boolean,
			  ByVal IsNotValidNationality As Boolean,
			  ByVal IsProformaMaritalStatus As Boolean,
			  ByVal IsProformaMaritalStatusAndIsNotPlaceholderSpouseSocialSecurityNo As Boolean,
			  ByVal IsSpouseAmericanOrGCH As Boolean,
			  ByVal MaritalStatusID_IsNotMarried As Boolean,
			  ByVal MaritalStatusID_IsNotMarried_HasProforma As Boolean,
			  ByVal MaritalStatusID_IsNotOther As Boolean,
			  ByVal SpouseAmericanOrGreenCardYNAnswerID_IsNotYes As Boolean,
			  ByVal SpouseGreenCardYNAnswerID_IsNotYes_SpouseNationalityTypeID_IsOther As Boolean,
			  ByVal SpouseLivedUSYNAnswerID_IsNotYes As Boolean,
			  ByVal SpouseLivedWithID_IsNotPartYear As Boolean,
			  ByVal SpouseNationalityTypeID_IsAmerican As Boolean,
			  ByVal SpouseNationalityTypeID_IsNotOther As Boolean,
			  ByVal SpouseVisaTypeID_IsNotOther As Boolean,
			  ByVal TaxReturnStatusID_IsFinal As Boolean,
			  ByVal VersionNo_GreaterThan1 As Boolean,
			  ByVal VersionNo_LessThan4 As Boolean,
			  ByVal VersionNoEquals1 As Boolean)

			' Me. is required because each parameter has the same name as its property; a plain
			' Add = Add would assign the parameter to itself and leave the read-only property at
			' False. Read-only auto-properties can only be set here, inside the constructor.
			Me.Add = Add
			Me.Edit = Edit
			Me.HasNoSpouseNationalityCountry1ID = HasNoSpouseNationalityCountry1ID
			Me.HasNoSpouseNationalityCountry2ID = HasNoSpouseNationalityCountry2ID
			Me.HasNoSpouseNationalityTypeID = HasNoSpouseNationalityTypeID
			Me.HasPrevYearMaritalStatusData = HasPrevYearMaritalStatusData
			Me.InclSpouseYNAnswerID_IsNotNo = InclSpouseYNAnswerID_IsNotNo
			Me.InclSpouseYNAnswerID_IsNotYes = InclSpouseYNAnswerID_IsNotYes
			Me.InclSpouseYNAnswerID_IsNotYes_SpouseNatTypeID_IsOther_SpouseGC_IsNotYes = InclSpouseYNAnswerID_IsNotYes_SpouseNatTypeID_IsOther_SpouseGC_IsNotYes
			Me.IsNotProformaMaritalStatus = IsNotProformaMaritalStatus
			Me.IsNotValidNationality = IsNotValidNationality
			Me.IsProformaMaritalStatus = IsProformaMaritalStatus
			Me.IsProformaMaritalStatusAndIsNotPlaceholderSpouseSocialSecurityNo = IsProformaMaritalStatusAndIsNotPlaceholderSpouseSocialSecurityNo
			Me.IsSpouseAmericanOrGCH = IsSpouseAmericanOrGCH
			Me.MaritalStatusID_IsNotMarried = MaritalStatusID_IsNotMarried
			Me.MaritalStatusID_IsNotMarried_HasProforma = MaritalStatusID_IsNotMarried_HasProforma
			Me.MaritalStatusID_IsNotOther = MaritalStatusID_IsNotOther
			Me.SpouseAmericanOrGreenCardYNAnswerID_IsNotYes = SpouseAmericanOrGreenCardYNAnswerID_IsNotYes
			Me.SpouseGreenCardYNAnswerID_IsNotYes_SpouseNationalityTypeID_IsOther = SpouseGreenCardYNAnswerID_IsNotYes_SpouseNationalityTypeID_IsOther
			Me.SpouseLivedUSYNAnswerID_IsNotYes = SpouseLivedUSYNAnswerID_IsNotYes
			Me.SpouseLivedWithID_IsNotPartYear = SpouseLivedWithID_IsNotPartYear
			Me.SpouseNationalityTypeID_IsAmerican = SpouseNationalityTypeID_IsAmerican
			Me.SpouseNationalityTypeID_IsNotOther = SpouseNationalityTypeID_IsNotOther
			Me.SpouseVisaTypeID_IsNotOther = SpouseVisaTypeID_IsNotOther
			Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
			Me.VersionNo_GreaterThan1 = VersionNo_GreaterThan1
			Me.VersionNo_LessThan4 = VersionNo_LessThan4
			Me.VersionNoEquals1 = VersionNoEquals1

		End Sub

	End Structure

	''' <summary>
	''' Controller has no members other than its constructor, so creating one is what activates the
	''' editor's event wiring.
	''' </summary>
	Public Class Controller

		''' <summary>
		''' Handlers are added and never removed here, so constructing two Controllers over the same
		''' configuration makes each handler run twice per event. Fields and BusinessLogic must
		''' already be populated, because AddHandler on a control that is Nothing throws
		''' NullReferenceException and leaves the wiring done so far in place.
		''' </summary>
		Public Sub New(config As Configuration)

			' With evaluates config once; if config is Nothing the first member access inside the
			' block throws. .Fields and .BusinessLogic are re-read on each statement, so they must
			' not change while the constructor runs.
			With config

				' The three buttons use Click, which fires once per press. The cancel button is
				' routed to a handler whose name lacks the Main prefix that the save and clear
				' handlers use.
				AddHandler .Fields.MainSaveButton.Click, AddressOf .BusinessLogic.MainSaveButton_Click
				AddHandler .Fields.MainCancelButton.Click, AddressOf .BusinessLogic.CancelButton_Click
				AddHandler .Fields.Main_ClearProformaSpouseInfoButton.Click, AddressOf .BusinessLogic.Main_ClearProformaSpouseInfoButton_Click
				' TextChanged fires on every keystroke and also whenever code assigns the Text
				' property, so this handler and the other TextChanged handlers below also run
				' during programmatic loads of the form.
				AddHandler .Fields.CompositeSpouseSocialSecurityNoTextBox.TextChanged, AddressOf .BusinessLogic.CompositeSpouseSocialSecurityNoTextBox_TextChanged
				' SelectedValueChanged fires when the combo box's SelectedValue changes, including
				' when the selection is changed from code or when its data source is rebound; the
				' combo-box handlers below therefore also run during form loading.
				AddHandler .Fields.InclSpouseYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.InclSpouseYNAnswerIDComboBox_SelectedValueChanged
				AddHandler .Fields.MaritalStatusIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.MaritalStatusIDComboBox_SelectedValueChanged
				AddHandler .Fields.MaritalStatusTextTextBox.TextChanged, AddressOf .BusinessLogic.MaritalStatusTextTextBox_TextChanged
				AddHandler .Fields.SpouseAmericanOrGreenCardYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseAmericanOrGreenCardYNAnswerIDComboBox_SelectedValueChanged
				' The date pickers are cast to the RalnoRo DateTimePicker so that its
				' ValueChanged event can be reached. DirectCast throws InvalidCastException if the
				' field holds any other control type, so swapping the picker control breaks this
				' constructor. The same applies to the other date pickers below.
				AddHandler DirectCast(.Fields.SpouseBirthDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).ValueChanged, AddressOf .BusinessLogic.SpouseBirthDateDatePicker_ValueChanged
				AddHandler .Fields.SpouseDeductionIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseDeductionIDComboBox_SelectedValueChanged
				AddHandler .Fields.SpouseEmailAddressTextBox.TextChanged, AddressOf .BusinessLogic.SpouseEmailAddressTextBox_TextChanged
				AddHandler .Fields.SpouseFirstNameTextBox.TextChanged, AddressOf .BusinessLogic.SpouseFirstNameTextBox_TextChanged
				AddHandler .Fields.SpouseForeignIncomeYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseForeignIncomeYNAnswerIDComboBox_SelectedValueChanged
				' The green-card combo box gets its own handler, separate from the
				' American-or-green-card combo box wired above, so each reacts independently.
				AddHandler .Fields.SpouseGreenCardYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseGreenCardYNAnswerIDComboBox_SelectedValueChanged
				AddHandler .Fields.SpouseLastNameTextBox.TextChanged, AddressOf .BusinessLogic.SpouseLastNameTextBox_TextChanged
				AddHandler DirectCast(.Fields.SpouseLivedUSEndDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).ValueChanged, AddressOf .BusinessLogic.SpouseLivedUSEndDateDatePicker_ValueChanged
				AddHandler DirectCast(.Fields.SpouseLivedUSStartDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).ValueChanged, AddressOf .BusinessLogic.SpouseLivedUSStartDateDatePicker_ValueChanged
				AddHandler .Fields.SpouseLivedUSYNAnswerIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseLivedUSYNAnswerIDComboBox_SelectedValueChanged
				AddHandler DirectCast(.Fields.SpouseLivedWithEndDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).ValueChanged, AddressOf .BusinessLogic.SpouseLivedWithEndDateDatePicker_ValueChanged
				AddHandler .Fields.SpouseLivedWithIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseLivedWithIDComboBox_SelectedValueChanged
				AddHandler DirectCast(.Fields.SpouseLivedWithStartDateDatePicker, RalnoRo.WinForms.Controls.DateTimePickers.DateTimePicker).ValueChanged, AddressOf .BusinessLogic.SpouseLivedWithStartDateDatePicker_ValueChanged
				AddHandler .Fields.SpouseMiddleNameTextBox.TextChanged, AddressOf .BusinessLogic.SpouseMiddleNameTextBox_TextChanged
				' Each of the three spouse nationality country combo boxes is wired to its own
				' handler, so changing one country does not by itself invoke the others' handlers.
				AddHandler .Fields.SpouseNationalityCountry1IDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseNationalityCountry1IDComboBox_SelectedValueChanged
				AddHandler .Fields.SpouseNationalityCountry2IDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseNationalityCountry2IDComboBox_SelectedValueChanged
				AddHandler .Fields.SpouseNationalityCountry3IDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseNationalityCountry3IDComboBox_SelectedValueChanged
				AddHandler .Fields.SpouseNationalityTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseNationalityTypeIDComboBox_SelectedValueChanged
				AddHandler .Fields.SpouseOccupationTextBox.TextChanged, AddressOf .BusinessLogic.SpouseOccupationTextBox_TextChanged
				AddHandler .Fields.SpouseVisaTypeIDComboBox.SelectedValueChanged, AddressOf .BusinessLogic.SpouseVisaTypeIDComboBox_SelectedValueChanged
				' This is the last subscription; a new editor control only reacts to changes once
				' a matching AddHandler line is added to this block.
				AddHandler .Fields.SpouseVisaTypeTextTextBox.TextChanged, AddressOf .BusinessLogic.SpouseVisaTypeTextTextBox_TextChanged

			End With

		End Sub

	End Class

End Namespace
