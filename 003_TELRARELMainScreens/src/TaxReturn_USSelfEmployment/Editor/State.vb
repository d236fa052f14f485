' Holds six read-only flags for the editor's mode and its record conditions, each set once through
' the constructor and fixed afterwards.
Namespace TaxReturn_USSelfEmployment.Editor
	Public Structure State

		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean
		Public ReadOnly Property HasNoTaxSelfEmployment_US As Boolean
		Public ReadOnly Property IsNotValidNationality As Boolean
		Public ReadOnly Property NonUSSelfEmploymentYNAnswerID_IsNotYes As Boolean
		Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

		''' <summary>
		''' Arguments map one-to-one, in order, to the properties of the same name; because State is
		''' a Structure, a default State that skips this constructor has all six flags False.
		''' </summary>
		Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoTaxSelfEmployment_US As Boolean, ByVal IsNotValidNationality As Boolean, ByVal NonUSSelfEmploymentYNAnswerID_IsNotYes As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
			Me.Add = Add
			Me.Edit = Edit
			Me.HasNoTaxSelfEmployment_US = HasNoTaxSelfEmployment_US
			Me.IsNotValidNationality = IsNotValidNationality
			Me.NonUSSelfEmploymentYNAnswerID_IsNotYes = NonUSSelfEmploymentYNAnswerID_IsNotYes
			Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
		End Sub


	End Structure
End Namespace
