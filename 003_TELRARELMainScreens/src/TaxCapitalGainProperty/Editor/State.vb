' Holds a fixed snapshot of thirteen Boolean flags, set once through the constructor and exposed
' as read-only auto-properties. Being a structure, each copy carries its own values, and a default
' instance has every flag False.
Namespace TaxCapitalGainProperty.Editor

  Public Structure State 

    ''' <summary>
    ''' Arguments are assigned by position, and all thirteen are required. Because they share one
    ''' type, swapping two in a call still compiles.
    ''' </summary>
    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal EverRentedYNAnswerID_IsNotYes As Boolean, ByVal HasNoSaleExpenseAmt As Boolean, ByVal InclSpouse_IsNo As Boolean, ByVal IsNotOwned2Years As Boolean, ByVal IsUS As Boolean, ByVal OtherSaleYNAnswerID_IsNotYes As Boolean, ByVal PrimaryResidenceYNAnswerID_IsNotYes As Boolean, ByVal SettlementYNAnswerID_IsNotYes As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean, ByVal VersionNo_GreaterThanOrEqualTo4 As Boolean, ByVal VersionNoEquals1 As Boolean )

      ' The underscore names are the backing fields of the read-only auto-properties below, which
      ' can only be assigned inside the constructor.
      _Add = Add
      _Edit = Edit
      _EverRentedYNAnswerID_IsNotYes = EverRentedYNAnswerID_IsNotYes
      _HasNoSaleExpenseAmt = HasNoSaleExpenseAmt
      _InclSpouse_IsNo = InclSpouse_IsNo
      _IsNotOwned2Years = IsNotOwned2Years
      _IsUS = IsUS
      _OtherSaleYNAnswerID_IsNotYes = OtherSaleYNAnswerID_IsNotYes
      _PrimaryResidenceYNAnswerID_IsNotYes = PrimaryResidenceYNAnswerID_IsNotYes
      _SettlementYNAnswerID_IsNotYes = SettlementYNAnswerID_IsNotYes
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
      _VersionNo_GreaterThanOrEqualTo4 = VersionNo_GreaterThanOrEqualTo4
      _VersionNoEquals1 = VersionNoEquals1
    End Sub

    Public ReadOnly Property Add As Boolean

    Public ReadOnly Property Edit As Boolean

    Public ReadOnly Property EverRentedYNAnswerID_IsNotYes As Boolean

    Public ReadOnly Property HasNoSaleExpenseAmt As Boolean

    Public ReadOnly Property InclSpouse_IsNo As Boolean

    Public ReadOnly Property IsNotOwned2Years As Boolean

    Public ReadOnly Property IsUS As Boolean

    Public ReadOnly Property OtherSaleYNAnswerID_IsNotYes As Boolean

    Public ReadOnly Property PrimaryResidenceYNAnswerID_IsNotYes As Boolean

    Public ReadOnly Property SettlementYNAnswerID_IsNotYes As Boolean

    ''' <summary>
    ''' Nothing here checks that the flags agree; for example, VersionNoEquals1 and
    ''' VersionNo_GreaterThanOrEqualTo4 can both be passed True.
    ''' </summary>
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

    Public ReadOnly Property VersionNo_GreaterThanOrEqualTo4 As Boolean

    Public ReadOnly Property VersionNoEquals1 As Boolean

  End Structure
End Namespace
