' Holds references to the controls of a tax return details screen as settable properties, with no
' logic of its own. Most editors are paired with a caption label held in a separate property
' carrying the "_Label" suffix. The declared control types fix what each field carries: free text,
' a nullable date, integer values, or a selection from a combo box. Whoever assigns these
' properties decides which live controls they point to, and any property never assigned stays
' Nothing.
Imports RalnoRo.WinForms.Interfaces
Imports RalnoRo.WinForms.Controls.TextBoxes
Imports RalnoRo.WinForms.Controls.Labels
Imports RalnoRo.WinForms.Controls.ComboBoxes

Namespace TaxReturn.Details
    Partial Public Class Fields
        Implements IFields

        ''' <summary>
        ''' Each caption is its own property, so a caption can be read or changed without touching
        ''' its editor; code that pairs them must match them by name.
        ''' </summary>
        Public Property ConfirmedDateTimeTextBox_Label As Label
        ''' <summary>
        ''' The Date? type argument lets this field hold Nothing for "no date" as distinct from an
        ''' actual date value.
        ''' </summary>
        Public Property ConfirmedDateTimeTextBox As MaskedDateTimeTextBox(Of Date?)
        Public Property CountryNameTextBox_Label As Label
        Public Property CountryNameTextBox As NonMaskedTextBox
        ''' <summary>
        ''' This combo box has no "_Label" partner, and neither do the ones on the front-load
        ''' review, child tax credit status, filing status and foreign tax status IDs, so code that
        ''' looks up a label for every control must allow for it being absent.
        ''' </summary>
        Public Property FFEligibilityReviewStatusIDComboBox As ComboBox
        Public Property FrontLoaderUIDComboBox_Label As Label
        Public Property FrontLoaderUIDComboBox As ComboBox
        Public Property FrontLoadReviewStatusIDComboBox As ComboBox
        Public Property MissingInfoNotesTextBox_Label As Label
        Public Property MissingInfoNotesTextBox As NonMaskedTextBox
        Public Property OfficeNameTextBox_Label As Label
        Public Property OfficeNameTextBox As NonMaskedTextBox
        Public Property SalesPersonUserDisplayNameTextBox_Label As Label
        Public Property SalesPersonUserDisplayNameTextBox As NonMaskedTextBox
        Public Property SentToCCHTextTextBox_Label As Label
        Public Property SentToCCHTextTextBox As NonMaskedTextBox
        Public Property SignerUserDisplayNameTextBox_Label As Label
        Public Property SignerUserDisplayNameTextBox As NonMaskedTextBox
        Public Property TaxContactUserDisplayNameTextBox_Label As Label
        Public Property TaxContactUserDisplayNameTextBox As NonMaskedTextBox
        Public Property TaxReturnNotesTextBox_Label As Label
        Public Property TaxReturnNotesTextBox As NonMaskedTextBox
        Public Property TaxReturnStatusNameTextBox_Label As Label
        Public Property TaxReturnStatusNameTextBox As NonMaskedTextBox
        Public Property TaxReturnTypeFullNameTextBox_Label As Label
        Public Property TaxReturnTypeFullNameTextBox As NonMaskedTextBox
        Public Property TaxYearTextBox_Label As Label
        ''' <summary>
        ''' Unlike the date field, the type argument here is a non-nullable Integer, so the value
        ''' type itself has no "empty" state.
        ''' </summary>
        Public Property TaxYearTextBox As MaskedNumericTextBox(Of Integer)
        Public Property BFR_YNAnswerNameTextBox_Label As Label
        Public Property BFR_YNAnswerNameTextBox As NonMaskedTextBox
        ''' <summary>
        ''' The Calc status fields are plain text boxes rather than combo boxes, so whatever is
        ''' assigned to them passes through as an unchecked string.
        ''' </summary>
        Public Property CalcChildTaxCreditStatusNameTextBox_Label As Label
        Public Property CalcChildTaxCreditStatusNameTextBox As NonMaskedTextBox
        Public Property CalcFilingStatusNameTextBox_Label As Label
        Public Property CalcFilingStatusNameTextBox As NonMaskedTextBox
        Public Property CalcForeignTaxStatusNameTextBox_Label As Label
        Public Property CalcForeignTaxStatusNameTextBox As NonMaskedTextBox
        Public Property CalcResidenceStatusNameTextBox_Label As Label
        Public Property CalcResidenceStatusNameTextBox As NonMaskedTextBox
        Public Property CalcSpouseForeignTaxStatusNameTextBox_Label As Label
        Public Property CalcSpouseForeignTaxStatusNameTextBox As NonMaskedTextBox
        Public Property CalcSpouseResidenceStatusNameTextBox_Label As Label
        Public Property CalcSpouseResidenceStatusNameTextBox As NonMaskedTextBox
        ''' <summary>
        ''' From here each form follows the same trio: a label, an Integer count box and a yes/no
        ''' answer combo with its own label, repeated for CapitalGain, FBAR, Form3520, Form5471,
        ''' Form8621, Form8858 and Form8865.
        ''' </summary>
        Public Property CapitalGainQtyTextBox_Label As Label
        Public Property CapitalGainQtyTextBox As MaskedNumericTextBox(Of Integer)
        Public Property CapitalGainYNAnswerIDComboBox_Label As Label
        Public Property CapitalGainYNAnswerIDComboBox As ComboBox
        Public Property ChildTaxCreditNotesTextBox_Label As Label
        Public Property ChildTaxCreditNotesTextBox As NonMaskedTextBox
        ''' <summary>
        ''' Child tax credit status is chosen through this combo box, while the Calc text box above
        ''' only shows a name.
        ''' </summary>
        Public Property ChildTaxCreditStatusIDComboBox As ComboBox
        Public Property CompositeMaritalStatusTextTextBox_Label As Label
        Public Property CompositeMaritalStatusTextTextBox As NonMaskedTextBox
        Public Property FBARQtyTextBox_Label As Label
        Public Property FBARQtyTextBox As MaskedNumericTextBox(Of Integer)
        Public Property FBARYNAnswerIDComboBox_Label As Label
        Public Property FBARYNAnswerIDComboBox As ComboBox
        ''' <summary>
        ''' FEIEYear1 takes a year as a whole number through the same integer masked box used for
        ''' the counts.
        ''' </summary>
        Public Property FEIEYear1TextBox_Label As Label
        Public Property FEIEYear1TextBox As MaskedNumericTextBox(Of Integer)
        Public Property FilingNotesTextBox_Label As Label
        Public Property FilingNotesTextBox As NonMaskedTextBox
        Public Property FilingStatusIDComboBox As ComboBox
        Public Property ForeignTaxNotesTextBox_Label As Label
        Public Property ForeignTaxNotesTextBox As NonMaskedTextBox
        Public Property ForeignTaxStatusIDComboBox As ComboBox
        Public Property Form3520QtyTextBox_Label As Label
        Public Property Form3520QtyTextBox As MaskedNumericTextBox(Of Integer)
        Public Property Form3520YNAnswerIDComboBox_Label As Label
        Public Property Form3520YNAnswerIDComboBox As ComboBox
        Public Property Form5471QtyTextBox_Label As Label
        Public Property Form5471QtyTextBox As MaskedNumericTextBox(Of Integer)
        Public Property Form5471YNAnswerIDComboBox_Label As Label
        Public Property Form5471YNAnswerIDComboBox As ComboBox
        Public Property Form8621QtyTextBox_Label As Label
        Public Property Form8621QtyTextBox As MaskedNumericTextBox(Of Integer)
        Public Property Form8621YNAnswerIDComboBox_Label As Label
        Public Property Form8621YNAnswerIDComboBox As ComboBox
        Public Property Form8858QtyTextBox_Label As Label
        Public Property Form8858QtyTextBox As MaskedNumericTextBox(Of Integer)
        Public Property Form8858YNAnswerIDComboBox_Label As Label
        Public Property Form8858YNAnswerIDComboBox As ComboBox
        Public Property Form8865QtyTextBox_Label As Label
        Public Property Form8865QtyTextBox As MaskedNumericTextBox(Of Integer)
        ''' <summary>
        ''' Caption for the Form8865 yes/no answer, following the same label-before-control order as
        ''' the other forms.
        ''' </summary>
        Public Property Form8865YNAnswerIDComboBox_Label As Label

    End Class
End Namespace
