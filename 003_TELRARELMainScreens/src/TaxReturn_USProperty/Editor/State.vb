' Holds seven Boolean flags describing the screen's situation: add or edit mode, nationality
' validity, whether the return status is final, and whether each of three yes/no answers is not
' Yes. Values are set only through the constructor and read through read-only properties, so a
' State never changes after it is built. As a Structure it is copied on assignment, and New
' State() with no arguments has every flag False.
Option Explicit On
Option Strict On
Option Infer Off

Namespace TaxReturn_USProperty.Editor

	Public Structure State
		''' <summary>
		''' Add and Edit are separate flags; nothing here stops both, or neither, from being True.
		''' </summary>
		Private _Add As Boolean
		Private _Edit As Boolean
		Private _IsNotValidNationality As Boolean
		Private _TaxReturnStatusID_IsFinal As Boolean
		Private _USPropertyEnergySavingYNAnswerID_IsNotYes As Boolean
		Private _USPropertyFTBYNAnswerID_IsNotYes As Boolean
		Private _USPropertyYNAnswerID_IsNotYes As Boolean
		Public ReadOnly Property Add() As Boolean
			Get
				Return _Add
			End Get
		End Property
		Public ReadOnly Property Edit() As Boolean
			Get
				Return _Edit
			End Get
		End Property
		Public ReadOnly Property IsNotValidNationality() As Boolean
			Get
				Return _IsNotValidNationality
			End Get
		End Property
		Public ReadOnly Property TaxReturnStatusID_IsFinal() As Boolean
			Get
				Return _TaxReturnStatusID_IsFinal
			End Get
		End Property
		Public ReadOnly Property USPropertyEnergySavingYNAnswerID_IsNotYes() As Boolean
			Get
				Return _USPropertyEnergySavingYNAnswerID_IsNotYes
			End Get
		End Property
		Public ReadOnly Property USPropertyFTBYNAnswerID_IsNotYes() As Boolean
			Get
				Return _USPropertyFTBYNAnswerID_IsNotYes
			End Get
		End Property
		Public ReadOnly Property USPropertyYNAnswerID_IsNotYes() As Boolean
			Get
				Return _USPropertyYNAnswerID_IsNotYes
			End Get
		End Property


		''' <summary>
		''' All seven parameters are Boolean and passed by position, so swapping two arguments still
		''' compiles and silently gives the wrong flags.
		''' </summary>
		Public Sub New( Add as Boolean, Edit as Boolean, IsNotValidNationality as Boolean, TaxReturnStatusID_IsFinal as Boolean, USPropertyEnergySavingYNAnswerID_IsNotYes as Boolean, USPropertyFTBYNAnswerID_IsNotYes as Boolean, USPropertyYNAnswerID_IsNotYes as Boolean)
			_Add = Add
			_Edit = Edit
			_IsNotValidNationality = IsNotValidNationality
			_TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
			_USPropertyEnergySavingYNAnswerID_IsNotYes = USPropertyEnergySavingYNAnswerID_IsNotYes
			_USPropertyFTBYNAnswerID_IsNotYes = USPropertyFTBYNAnswerID_IsNotYes
			_USPropertyYNAnswerID_IsNotYes = USPropertyYNAnswerID_IsNotYes
		End Sub
	End Structure

end namespace
