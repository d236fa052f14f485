' Holds a fixed set of flags describing the screen's mode: add or edit, nationality validity, a No
' answer on state filing, final return status, and version 1. All properties are read-only, so a
' value is set once through the constructor and cannot change afterwards.
Namespace TaxReturn_StateFiling.Editor

	Public Structure State

#Region " Properties "

		''' <summary>
		''' New State() with no arguments gives a structure whose flags are all False.
		''' </summary>
		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean
		Public ReadOnly Property IsNotValidNationality As Boolean
		Public ReadOnly Property StateFilingYNAnswerID_IsNo As Boolean
		Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
		Public ReadOnly Property VersionNoEquals1 As Boolean

#End Region

#Region " Constructor "

		''' <summary>
		''' Set the state for this screen
		''' </summary>
		Public Sub New(Add As Boolean,
					   Edit As Boolean,
					   IsNotValidNationality As Boolean,
					   StateFilingYNAnswerID_IsNo As Boolean,
					   TaxReturnStatusID_IsFinal As Boolean,
					   VersionNoEquals1 As Boolean
					   )

			' The backing fields are assigned directly because read-only auto-properties can be
			' set only inside the constructor.
			_Add = Add
			_Edit = Edit
			_IsNotValidNationality = IsNotValidNationality
			_StateFilingYNAnswerID_IsNo = StateFilingYNAnswerID_IsNo
			_TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
			_VersionNoEquals1 = VersionNoEquals1

		End Sub

#End Region

	End Structure

End Namespace
