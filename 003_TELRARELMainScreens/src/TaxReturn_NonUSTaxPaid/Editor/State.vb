Namespace TaxReturn_NonUSTaxPaid.Editor

  ''' <summary>
  ''' The screen flags BusinessLogic works out in GetState. Values are set only through the
  ''' constructor, whose arguments are in the alphabetical order of the flags.
  ''' </summary>
  Public Structure State

    ''' <summary>
    ''' None of the nine flags has a setter, so a State cannot change after it is built; a default
    ''' State (Nothing) has every flag False.
    ''' </summary>
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property HasNoTaxPayment_NonUS As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
    Public ReadOnly Property NonUSTaxReturnFileYNAnswerID_IsNotNo_VersionGreaterEqual4 As Boolean
    Public ReadOnly Property NonUSTaxReturnYNAnswerID_IsNotYes As Boolean
    Public ReadOnly Property NonUSTaxYNAnswerID_IsNotYes_VersionNoLessThan4 As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Public ReadOnly Property VersionNo_LessThan4 As Boolean

    ''' <summary>
    ''' All nine parameters are Booleans in one fixed positional order, so swapping two arguments in
    ''' a call still compiles and silently swaps the two flags. Callers must keep this order.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoTaxPayment_NonUS As Boolean, ByVal IsNotValidNationality As Boolean, ByVal NonUSTaxReturnFileYNAnswerID_IsNotNo_VersionGreaterEqual4 As Boolean, ByVal NonUSTaxReturnYNAnswerID_IsNotYes As Boolean, ByVal NonUSTaxYNAnswerID_IsNotYes_VersionNoLessThan4 As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean, ByVal VersionNo_LessThan4 As Boolean)
      ' Each read-only auto-property is written through its underscore backing field, which only
      ' the constructor can do.
      _Add = Add
      _Edit = Edit
      _HasNoTaxPayment_NonUS = HasNoTaxPayment_NonUS
      _IsNotValidNationality = IsNotValidNationality
      _NonUSTaxReturnFileYNAnswerID_IsNotNo_VersionGreaterEqual4 = NonUSTaxReturnFileYNAnswerID_IsNotNo_VersionGreaterEqual4
      _NonUSTaxReturnYNAnswerID_IsNotYes = NonUSTaxReturnYNAnswerID_IsNotYes
      _NonUSTaxYNAnswerID_IsNotYes_VersionNoLessThan4 = NonUSTaxYNAnswerID_IsNotYes_VersionNoLessThan4
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
      _VersionNo_LessThan4 = VersionNo_LessThan4
    End Sub

  End Structure

End Namespace
