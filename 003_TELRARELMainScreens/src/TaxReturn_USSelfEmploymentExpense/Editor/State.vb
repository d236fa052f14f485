' Holds four read-only flags about the expense screen. They are set only through the constructor,
' and a default State has all four False.
Option Explicit On
Option Infer Off
Option Strict On

Namespace TaxReturn_USSelfEmploymentExpense.Editor
Public Structure State
  Private _HasNoProformaData As Boolean
  Private _HasNoTaxSelfEmploymentExpense_US As Boolean
  Private _IsNotValidNationality As Boolean
  Private _TaxReturnStatusID_IsFinal As Boolean

  Public ReadOnly Property HasNoProformaData As Boolean
    Get
      Return _HasNoProformaData
    End Get
  End Property
  Public ReadOnly Property HasNoTaxSelfEmploymentExpense_US As Boolean
    Get
      Return _HasNoTaxSelfEmploymentExpense_US
    End Get
  End Property
  Public ReadOnly Property IsNotValidNationality As Boolean
    Get
      Return _IsNotValidNationality
    End Get
  End Property
  Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Get
      Return _TaxReturnStatusID_IsFinal
    End Get
  End Property
  ''' <summary>
  ''' Arguments are positional in the declared order, so swapping two Boolean arguments still
  ''' compiles but sets the wrong flags.
  ''' </summary>
  Public Sub New(HasNoProformaData As Boolean, HasNoTaxSelfEmploymentExpense_US As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean)
    Me._HasNoProformaData = HasNoProformaData
    Me._HasNoTaxSelfEmploymentExpense_US = HasNoTaxSelfEmploymentExpense_US
    Me._IsNotValidNationality = IsNotValidNationality
    Me._TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
  End Sub
End Structure
End Namespace
