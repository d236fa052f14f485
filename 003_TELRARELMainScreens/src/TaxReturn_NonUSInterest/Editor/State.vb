Namespace TaxReturn_NonUSInterest.Editor

  ''' <summary>
  ''' The screen flags BusinessLogic works out in GetState. Values are set only through the
  ''' constructor, whose arguments are in the alphabetical order of the flags.
  ''' </summary>
  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoTaxInterest_NonUS As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property NonUSInterestYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoTaxInterest_NonUS As Boolean, ByVal IsNotValidNationality As Boolean, ByVal NonUSInterestYNAnswerID_IsNotYes As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
      _Add = Add
      _Edit = Edit
      _HasNoTaxInterest_NonUS = HasNoTaxInterest_NonUS
      _IsNotValidNationality = IsNotValidNationality
      _NonUSInterestYNAnswerID_IsNotYes = NonUSInterestYNAnswerID_IsNotYes
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

  End Structure

End Namespace
