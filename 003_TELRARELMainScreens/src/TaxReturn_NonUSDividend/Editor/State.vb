Namespace TaxReturn_NonUSDividend.Editor

  ''' <summary>
  ''' The screen flags BusinessLogic works out in GetState. Values are set only through the
  ''' constructor, whose arguments are in the alphabetical order of the flags.
  ''' </summary>
  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoTaxDividend_NonUS As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property NonUSDividendYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoTaxDividend_NonUS As Boolean, ByVal IsNotValidNationality As Boolean, ByVal NonUSDividendYNAnswerID_IsNotYes As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
      _Add = Add
      _Edit = Edit
      _HasNoTaxDividend_NonUS = HasNoTaxDividend_NonUS
      _IsNotValidNationality = IsNotValidNationality
      _NonUSDividendYNAnswerID_IsNotYes = NonUSDividendYNAnswerID_IsNotYes
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

  End Structure

End Namespace
