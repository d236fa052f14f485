Imports RalnoRo.WinForms.Controls

Namespace TaxReturn.Details

  Partial Public Class Fields
    Implements RalnoRo.WinForms.Interfaces.IFields

    ''' <summary>
    ''' Every property here is auto-implemented with a public setter, so each one holds Nothing
    ''' until a caller assigns a control to it. Calling a member on any of them before that
    ''' assignment raises a NullReferenceException.
    ''' </summary>
    Public Property Form8865YNAnswerIDComboBox As ComboBoxes.ComboBox
    ''' <summary>
    ''' Caption properties take the name of the control they sit beside plus "_Label". This pairs
    ''' each label with the input declared on the next line.
    ''' </summary>
    Public Property Form8938QtyTextBox_Label As Labels.Label
    ''' <summary>
    ''' The Integer type argument means this box carries only whole numbers within Integer range, so
    ''' a fractional quantity cannot be held.
    ''' </summary>
    Public Property Form8938QtyTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property Form8938YNAnswerIDComboBox_Label As Labels.Label
    ''' <summary>
    ''' A ComboBox with the same Form8938 prefix follows the quantity box. The RentalProperty and
    ''' SelfEmployment members below repeat this pairing of a Qty box with a YNAnswerID combo box.
    ''' </summary>
    Public Property Form8938YNAnswerIDComboBox As ComboBoxes.ComboBox
    Public Property FTCPaymentTypeIDComboBox_Label As Labels.Label
    Public Property FTCPaymentTypeIDComboBox As ComboBoxes.ComboBox
    Public Property GreenCard_YNAnswerNameTextBox_Label As Labels.Label
    Public Property GreenCard_YNAnswerNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property HasChildTaxCreditQualifyingDependent_YNAnswerNameTextBox_Label As Labels.Label
    Public Property HasChildTaxCreditQualifyingDependent_YNAnswerNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property HasHeadOfHouseholdQualifyingDependent_YNAnswerNameTextBox_Label As Labels.Label
    Public Property HasHeadOfHouseholdQualifyingDependent_YNAnswerNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property InclSpouse_YNAnswerNameTextBox_Label As Labels.Label
    Public Property InclSpouse_YNAnswerNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property IRSConsent2_YNAnswerNameTextBox_Label As Labels.Label
    Public Property IRSConsent2_YNAnswerNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property IsStreamlineProcessCheckBox_Label As Labels.Label
    ''' <summary>
    ''' A CheckBox holds a two-state value here, unlike the many YNAnswerName members, which are
    ''' free-text NonMaskedTextBox controls.
    ''' </summary>
    Public Property IsStreamlineProcessCheckBox As CheckBoxes.CheckBox
    Public Property IsTreatyResourcingCheckBox_Label As Labels.Label
    Public Property IsTreatyResourcingCheckBox As CheckBoxes.CheckBox
    Public Property NationalityFullNameTextBox_Label As Labels.Label
    Public Property NationalityFullNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property NationalityIsBFRApproved_YNAnswerNameTextBox_Label As Labels.Label
    Public Property NationalityIsBFRApproved_YNAnswerNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property NonUSDaysFullTextTextBox_Label As Labels.Label
    Public Property NonUSDaysFullTextTextBox As TextBoxes.NonMaskedTextBox
    Public Property NonUSEmployment_YNAnswerNameTextBox_Label As Labels.Label
    Public Property NonUSEmployment_YNAnswerNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property NonUSSelfEmployment_YNAnswerNameTextBox_Label As Labels.Label
    Public Property NonUSSelfEmployment_YNAnswerNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property NonUSUSDTaxAmtTextBox_Label As Labels.Label
    ''' <summary>
    ''' Decimal is used for this amount, so base-ten values such as 0.1 and 0.2 add and compare
    ''' exactly, which Double would not guarantee.
    ''' </summary>
    Public Property NonUSUSDTaxAmtTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property OtherParticularsNotesTextBox_Label As Labels.Label
    Public Property OtherParticularsNotesTextBox As TextBoxes.NonMaskedTextBox
    Public Property ProjectComplexityNameTextBox_Label As Labels.Label
    Public Property ProjectComplexityNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property ProjectTypeIDComboBox_Label As Labels.Label
    Public Property ProjectTypeIDComboBox As ComboBoxes.ComboBox
    Public Property RentalPropertyQtyTextBox_Label As Labels.Label
    Public Property RentalPropertyQtyTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property RentalPropertyYNAnswerIDComboBox_Label As Labels.Label
    Public Property RentalPropertyYNAnswerIDComboBox As ComboBoxes.ComboBox
    Public Property ResidenceNotesTextBox_Label As Labels.Label
    Public Property ResidenceNotesTextBox As TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' No "_Label" property is declared beside this combo box. The same holds for the SBFR box and
    ''' for the spouse controls from SpouseFEIEYear down to SpouseUSDepartureDate.
    ''' </summary>
    Public Property ResidenceStatusIDComboBox As ComboBoxes.ComboBox
    Public Property SBFR_YNAnswerNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property SelfEmploymentQtyTextBox_Label As Labels.Label
    Public Property SelfEmploymentQtyTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property SelfEmploymentYNAnswerIDComboBox_Label As Labels.Label
    Public Property SelfEmploymentYNAnswerIDComboBox As ComboBoxes.ComboBox
    Public Property SpouseAmericanOrGreenCard_YNAnswerNameTextBox_Label As Labels.Label
    Public Property SpouseAmericanOrGreenCard_YNAnswerNameTextBox As TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' The year is typed as Integer, so it is kept as a whole number rather than as a date.
    ''' </summary>
    Public Property SpouseFEIEYearTextBox As TextBoxes.MaskedNumericTextBox(Of Integer)
    Public Property SpouseForeignTaxStatusIDComboBox As ComboBoxes.ComboBox
    Public Property SpouseNationalityIsBFRApproved_YNAnswerNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property SpouseNonUSDaysFullTextTextBox As TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' The spouse amount uses the same Decimal masked box as the primary amount above, so both
    ''' sides of the return hold values of one numeric type.
    ''' </summary>
    Public Property SpouseNonUSUSDTaxAmtTextBox As TextBoxes.MaskedNumericTextBox(Of Decimal)
    Public Property SpouseResidenceStatusIDComboBox As ComboBoxes.ComboBox
    ''' <summary>
    ''' Date? is nullable, so the box can hold Nothing when no date is entered. This keeps an empty
    ''' entry apart from the Date default of 1/1/0001.
    ''' </summary>
    Public Property SpouseUSDepartureDateTextBox As TextBoxes.MaskedDateTimeTextBox(Of Date?)
    Public Property SUSR_YNAnswerNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property USDepartureDate1TextBox_Label As Labels.Label
    ''' <summary>
    ''' The trailing 1 is part of the name as it stands. The control uses the same nullable Date?
    ''' type as the spouse departure box.
    ''' </summary>
    Public Property USDepartureDate1TextBox As TextBoxes.MaskedDateTimeTextBox(Of Date?)
    Public Property USEmployment_YNAnswerNameTextBox_Label As Labels.Label
    Public Property USEmployment_YNAnswerNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property USR_YNAnswerNameTextBox_Label As Labels.Label
    Public Property USR_YNAnswerNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property USRetirement_YNAnswerNameTextBox_Label As Labels.Label
    Public Property USRetirement_YNAnswerNameTextBox As TextBoxes.NonMaskedTextBox
    Public Property USSelfEmployment_YNAnswerNameTextBox_Label As Labels.Label
    Public Property USSelfEmployment_YNAnswerNameTextBox As TextBoxes.NonMaskedTextBox
    ''' <summary>
    ''' Like every NonMaskedTextBox here, it takes no type argument, whereas the masked boxes are
    ''' each bound to Integer, Decimal or Date?.
    ''' </summary>
    Public Property CCHResponseTextTextBox As TextBoxes.NonMaskedTextBox

    ''' <summary>
    ''' Both grids are plain Grid instances with no row type in their declaration, and they start as
    ''' Nothing like the controls above.
    ''' </summary>
    Public Property TaxReturnComplexityGrid As Grids.Grid
    Public Property TaxReturn_WinScreenGrid As Grids.Grid

  End Class
End Namespace
