Namespace TaxReturn_CorrespondenceAddress.Editor

  ''' <summary>
  ''' The screen flags BusinessLogic works out in GetState. Values are set only through the
  ''' constructor, whose arguments are in the alphabetical order of the flags.
  ''' </summary>
  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property CorrespondenceAddressYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property CorrespondenceCountryID_IsNotUS As Boolean
    Public ReadOnly Property CorrespondenceCountryID_IsUS As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal CorrespondenceAddressYNAnswerID_IsNotYes As Boolean, ByVal CorrespondenceCountryID_IsNotUS As Boolean, ByVal CorrespondenceCountryID_IsUS As Boolean, ByVal Edit As Boolean, ByVal IsNotValidNationality As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
      _Add = Add
      _CorrespondenceAddressYNAnswerID_IsNotYes = CorrespondenceAddressYNAnswerID_IsNotYes
      _CorrespondenceCountryID_IsNotUS = CorrespondenceCountryID_IsNotUS
      _CorrespondenceCountryID_IsUS = CorrespondenceCountryID_IsUS
      _Edit = Edit
      _IsNotValidNationality = IsNotValidNationality
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

  End Structure

End Namespace
