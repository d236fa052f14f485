Namespace TaxIRAContribution.Editor

  ''' <summary>
  ''' Read-only set of screen flags (add, edit, proforma data, spouse inclusion). Values are fixed
  ''' by the constructor.
  ''' </summary>
  Public Structure State

    ''' <summary>
    ''' These fields are set only by the constructor, so a default State made without it has every
    ''' flag False.
    ''' </summary>
    Private _Add As Boolean
    Private _Edit As Boolean
    Private _HasProformaData As Boolean
    Private _InclSpouse_IsNo As Boolean

    ''' <summary>
    ''' Each property only returns its field, so reading a State never changes it.
    ''' </summary>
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

    Public ReadOnly Property HasProformaData() As Boolean
      Get
        Return _HasProformaData
      End Get
    End Property

    Public ReadOnly Property InclSpouse_IsNo() As Boolean
      Get
        Return _InclSpouse_IsNo
      End Get
    End Property

    ''' <summary>
    ''' Copies each argument into its field unchanged and accepts any combination, including Add and
    ''' Edit both True; as a value type, every copy of a State carries its own flags.
    ''' </summary>
    Public Sub New(Add As Boolean, Edit As Boolean, HasProformaData As Boolean, InclSpouse_IsNo As Boolean)
      _Add = Add
      _Edit = Edit
      _HasProformaData = HasProformaData
      _InclSpouse_IsNo = InclSpouse_IsNo
    End Sub

  End Structure
End Namespace
