Namespace TaxReturn_NonUSEmployment.Editor

  ''' <summary>
  ''' The screen flags BusinessLogic works out in GetState. Values are set only through the
  ''' constructor, whose arguments are in the alphabetical order of the flags.
  ''' </summary>
  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoTaxEmployer As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property NonUSEmploymentStockOptionYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property NonUSEmploymentYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoTaxEmployer As Boolean, ByVal IsNotValidNationality As Boolean, ByVal NonUSEmploymentStockOptionYNAnswerID_IsNotYes As Boolean, ByVal NonUSEmploymentYNAnswerID_IsNotYes As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
      _Add = Add
      _Edit = Edit
      _HasNoTaxEmployer = HasNoTaxEmployer
      _IsNotValidNationality = IsNotValidNationality
      _NonUSEmploymentStockOptionYNAnswerID_IsNotYes = NonUSEmploymentStockOptionYNAnswerID_IsNotYes
      _NonUSEmploymentYNAnswerID_IsNotYes = NonUSEmploymentYNAnswerID_IsNotYes
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

  End Structure

End Namespace
