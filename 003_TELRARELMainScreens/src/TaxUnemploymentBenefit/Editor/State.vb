Namespace TaxUnemploymentBenefit.Editor

  ''' <summary>
  ''' The screen flags BusinessLogic works out in GetState. Values are set only through the
  ''' constructor, whose arguments are in the alphabetical order of the flags.
  ''' </summary>
  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property BenefitTypeID_IsNotOther As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property InclSpouse_IsNo As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal BenefitTypeID_IsNotOther As Boolean, ByVal Edit As Boolean, ByVal InclSpouse_IsNo As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
      _Add = Add
      _BenefitTypeID_IsNotOther = BenefitTypeID_IsNotOther
      _Edit = Edit
      _InclSpouse_IsNo = InclSpouse_IsNo
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

  End Structure

End Namespace
