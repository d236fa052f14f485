' Holds a fixed set of yes/no conditions for the US interest editor: add or edit mode, whether
' there are no US interest rows, nationality validity, final return status, and answer and version
' checks. The caller computes every flag and passes it once through the constructor. The
' properties are read-only, so a new State is needed whenever any condition changes. Some flags
' already combine an answer with a version threshold, so code can test one flag instead of two.
Namespace TaxReturn_USInterest.Editor
	Public Structure State
		''' <summary>
		''' Add and Edit are independent flags, and nothing here stops both being True or both
		''' False.
		''' </summary>
		Public ReadOnly Property Add As Boolean
		Public ReadOnly Property Edit As Boolean
		Public ReadOnly Property HasNoTaxInterest_US As Boolean
        Public ReadOnly Property IsNotValidNationality As Boolean
		Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
		Public ReadOnly Property USInterestForm1099AnswerTypeID_IsYesForAll_VersionNo_LessThan4 As Boolean
		Public ReadOnly Property USInterestYNAnswerID_IsNotYes As Boolean
		Public ReadOnly Property USInterestYNAnswerID_IsNotYes_VersionGreaterThanOrEqualTo4 As Boolean
		Public ReadOnly Property VersionNo_GreaterThanOrEqualTo4 As Boolean
		Public ReadOnly Property VersionNoEquals1 As Boolean

		''' <summary>
		''' All ten parameters are Boolean and positional, so swapping two arguments still compiles.
		''' A default State() has every flag False.
		''' </summary>
		Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoTaxInterest_US As Boolean, ByVal IsNotValidNationality As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean, ByVal USInterestForm1099AnswerTypeID_IsYesForAll_VersionNo_LessThan4 As Boolean, ByVal USInterestYNAnswerID_IsNotYes As Boolean, ByVal USInterestYNAnswerID_IsNotYes_VersionGreaterThanOrEqualTo4 As Boolean, ByVal VersionNo_GreaterThanOrEqualTo4 As Boolean, ByVal VersionNoEquals1 As Boolean)
			Me.Add = Add
			Me.Edit = Edit
			Me.HasNoTaxInterest_US = HasNoTaxInterest_US
            Me.IsNotValidNationality = IsNotValidNationality
			Me.TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
			Me.USInterestForm1099AnswerTypeID_IsYesForAll_VersionNo_LessThan4 = USInterestForm1099AnswerTypeID_IsYesForAll_VersionNo_LessThan4
			Me.USInterestYNAnswerID_IsNotYes = USInterestYNAnswerID_IsNotYes
			Me.USInterestYNAnswerID_IsNotYes_VersionGreaterThanOrEqualTo4 = USInterestYNAnswerID_IsNotYes_VersionGreaterThanOrEqualTo4
			Me.VersionNo_GreaterThanOrEqualTo4 = VersionNo_GreaterThanOrEqualTo4
			Me.VersionNoEquals1 = VersionNoEquals1
		End Sub
	End Structure
End Namespace
