' Holds a read-only snapshot of six flags describing the editor: add or edit mode, whether a
' capital gain is missing, nationality validity, whether the combo answer is not yes, and whether
' the return status is final. Values are set once through the constructor and cannot change
' afterwards.
Namespace TaxReturn_NonUSCapitalGainNonProperty.Editor
	''' <summary>
	''' As a structure, a default State has all six flags False.
	''' </summary>
	Public Structure State
		Private _Add As Boolean
		Public ReadOnly Property Add() As Boolean
			Get
				Return _Add
			End Get
		End Property
		Private _Edit As Boolean
		Public ReadOnly Property Edit() As Boolean
			Get
				Return _Edit
			End Get
		End Property
		Private _HasNoTaxCapitalGain As Boolean
		Public ReadOnly Property HasNoTaxCapitalGain() As Boolean
			Get
				Return _HasNoTaxCapitalGain
			End Get
		End Property
		Private _IsNotValidNationality As Boolean
		Public ReadOnly Property IsNotValidNationality() As Boolean
			Get
				Return _IsNotValidNationality
			End Get
		End Property
		Private _NonUSCapitalGainNonPropertyYNAnswerID_IsNotYes As Boolean
		Public ReadOnly Property NonUSCapitalGainNonPropertyYNAnswerID_IsNotYes() As Boolean
			Get
				Return _NonUSCapitalGainNonPropertyYNAnswerID_IsNotYes
			End Get
		End Property
		Private _TaxReturnStatusID_IsFinal As Boolean
		Public ReadOnly Property TaxReturnStatusID_IsFinal() As Boolean
			Get
				Return _TaxReturnStatusID_IsFinal
			End Get
		End Property

		''' <summary>
		''' Arguments are taken in the same order as the properties are declared; passing them
		''' positionally in another order silently swaps flags, since all are Boolean.
		''' </summary>
		Public Sub New (ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoTaxCapitalGain As Boolean, ByVal IsNotValidNationality As Boolean, ByVal NonUSCapitalGainNonPropertyYNAnswerID_IsNotYes As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean) 
			_Add = Add
			_Edit = Edit
			_HasNoTaxCapitalGain = HasNoTaxCapitalGain
			_IsNotValidNationality = IsNotValidNationality
			_NonUSCapitalGainNonPropertyYNAnswerID_IsNotYes = NonUSCapitalGainNonPropertyYNAnswerID_IsNotYes
			_TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
		End Sub

    End Structure

End Namespace
