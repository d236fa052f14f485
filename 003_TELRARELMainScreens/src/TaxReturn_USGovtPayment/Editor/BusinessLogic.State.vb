Imports TELRAREL.Common.Helpers
Imports TELRAREL.Common.DAL.Silos.TaxReturn_USGovtPayment

Namespace TaxReturn_USGovtPayment.Editor

#Region " Public Structure State "
  ''' <summary>
  ''' Snapshot of the screen state. Values can be set only through the constructor. A default State
  ''' has all four flags False.
  ''' </summary>
  Public Structure State

#Region " Public ReadOnly Properties "
    ''' <summary>
    ''' Holds four independent boolean flags in private backing fields, each exposed only through a
    ''' matching read-only property and filled in one step by the constructor.
    ''' </summary>
    Private _Add As Boolean
    Public ReadOnly Property Add As Boolean
      Get
        Return _Add
      End Get
    End Property

    Private _Edit As Boolean
    ''' <summary>
    ''' Add and Edit are stored separately and nothing here ties them together, so a State can
    ''' report both True or both False.
    ''' </summary>
    Public ReadOnly Property Edit As Boolean
      Get
        Return _Edit
      End Get
    End Property

    Private _IsNotValidNationality As Boolean
    Public ReadOnly Property IsNotValidNationality As Boolean
      Get
        Return _IsNotValidNationality
      End Get
    End Property

    Private _TaxReturnStatusID_IsFinal As Boolean
    Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
      Get
        Return _TaxReturnStatusID_IsFinal
      End Get
    End Property
#End Region

#Region " Public Sub New(Add, ...) "
    ''' <summary>
    ''' Inside this constructor each parameter shadows the property of the same name, so every
    ''' assignment targets the underscore field; because VB ignores case, the underscore prefix is
    ''' what keeps fields and parameters distinct.
    ''' </summary>
    Public Sub New(Add As Boolean, Edit As Boolean, IsNotValidNationality As Boolean, TaxReturnStatusID_IsFinal As Boolean)
      _Add = Add
      _Edit = Edit
      _IsNotValidNationality = IsNotValidNationality
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    End Sub
#End Region
  End Structure
#End Region

End Namespace
