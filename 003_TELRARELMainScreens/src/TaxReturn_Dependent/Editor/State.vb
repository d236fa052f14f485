Namespace TaxReturn_Dependent.Editor

  ''' <summary>
  ''' The screen flags BusinessLogic works out in GetState. Values are set only through the
  ''' constructor, whose arguments are in the alphabetical order of the flags.
  ''' </summary>
  Public Structure State

    ''' <summary>
    ''' State is a Structure, so a value made with New State() or left at its default has every flag
    ''' False, not the values GetState works out.
    ''' </summary>
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property DependentYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoTaxDependent As Boolean
    Public ReadOnly Property InclSpouse_IsNotNo As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    ''' <summary>
    ''' This single flag stands for two conditions. Its value comes only from the constructor
    ''' argument; nothing here checks either condition.
    ''' </summary>
    Public ReadOnly Property SpouseNationalityTypeID_IsOther_SpouseGreenCardYNAnswerID_IsNo As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    ''' <summary>
    ''' All eight parameters are Boolean, so a call that swaps two of them still compiles. Only the
    ''' alphabetical order ties each position to its flag.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal DependentYNAnswerID_IsNotYes As Boolean, ByVal Edit As Boolean, ByVal HasNoTaxDependent As Boolean, ByVal InclSpouse_IsNotNo As Boolean, ByVal IsNotValidNationality As Boolean, ByVal SpouseNationalityTypeID_IsOther_SpouseGreenCardYNAnswerID_IsNo As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
      ' A ReadOnly auto-property gets its value through its implicit backing field. No other
      ' member can change these values once the constructor returns.
      _Add = Add
      _DependentYNAnswerID_IsNotYes = DependentYNAnswerID_IsNotYes
      _Edit = Edit
      _HasNoTaxDependent = HasNoTaxDependent
      _InclSpouse_IsNotNo = InclSpouse_IsNotNo
      _IsNotValidNationality = IsNotValidNationality
      _SpouseNationalityTypeID_IsOther_SpouseGreenCardYNAnswerID_IsNo = SpouseNationalityTypeID_IsOther_SpouseGreenCardYNAnswerID_IsNo
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub

  End Structure

End Namespace
