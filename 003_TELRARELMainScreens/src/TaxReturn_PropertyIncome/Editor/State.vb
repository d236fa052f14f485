' Holds a fixed set of six flags describing the editor's situation, such as add or edit mode,
' whether a tax property exists, whether the nationality is invalid, whether the property income
' answer is No and whether the return status is final. All are set together by the constructor and
' exposed read-only.
Namespace TaxReturn_PropertyIncome.Editor
Public Structure State

#Region "Fields"

   ''' <summary>
   ''' A default State, created without the constructor, has all six flags False.
   ''' </summary>
   Private _Add As Boolean
   Private _Edit As Boolean
   Private _HasNoTaxProperty As Boolean
   Private _IsNotValidNationality As Boolean
   Private _PropertyIncomeYNAnswerID_IsNo As Boolean
   Private _TaxReturnStatusID_IsFinal As Boolean

#End Region
#Region "Properties"

   Public ReadOnly Property Add() As Boolean
      Get
         Return _Add
      End Get
   End Property

   Public ReadOnly Property Edit() As Boolean
      Get
         Return _Edit
      End Get
   End Property

   Public ReadOnly Property HasNoTaxProperty() As Boolean
      Get
         Return _HasNoTaxProperty
      End Get
   End Property

   Public ReadOnly Property IsNotValidNationality() As Boolean
      Get
         Return _IsNotValidNationality
      End Get
   End Property

   Public ReadOnly Property PropertyIncomeYNAnswerID_IsNo() As Boolean
      Get
         Return _PropertyIncomeYNAnswerID_IsNo
      End Get
   End Property

   Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
      Get
         Return _TaxReturnStatusID_IsFinal
      End Get
   End Property

#End Region
#Region "Constructors"

   ''' <summary>
   ''' Arguments are taken in the same order as the fields; a new value is needed to change any
   ''' flag.
   ''' </summary>
   Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal HasNoTaxProperty As Boolean, ByVal IsNotValidNationality As Boolean, ByVal PropertyIncomeYNAnswerID_IsNo As Boolean, ByVal TaxReturnStatusID_IsFinal As Boolean)
      _Add = Add
      _Edit = Edit
      _HasNoTaxProperty = HasNoTaxProperty
      _IsNotValidNationality = IsNotValidNationality
      _PropertyIncomeYNAnswerID_IsNo = PropertyIncomeYNAnswerID_IsNo
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
   End Sub

#End Region

End Structure
End Namespace
