' Carries six flags that describe the editor's current state. They are set only through the
' constructor and exposed through read-only properties, so a value cannot be changed after it is
' built.
Namespace TaxDividend_NonUS.Editor
Public Structure State
  Private _Add As Boolean
  Private _Edit As Boolean
  Private _HasProformaData As Boolean
  Private _InclSpouse_IsNo As Boolean
  Private _TaxReturnStatusID_IsFinal As Boolean
  Private _VersionNoEquals1 As Boolean
  Public ReadOnly Property Add As Boolean
    Get
      Return _Add
    End Get
  End Property
  Public ReadOnly Property Edit As Boolean
    Get
      Return _Edit
    End Get
  End Property
  Public ReadOnly Property HasProformaData As Boolean
    Get
      Return _HasProformaData
    End Get
  End Property
  Public ReadOnly Property InclSpouse_IsNo As Boolean
    Get
      Return _InclSpouse_IsNo
    End Get
  End Property
  Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean
    Get
      Return _TaxReturnStatusID_IsFinal
    End Get
  End Property
  Public ReadOnly Property VersionNoEquals1 As Boolean
    Get
      Return _VersionNoEquals1
    End Get
  End Property
  ''' <summary>
  ''' Arguments are stored in the order given. A default State, created without this constructor,
  ''' has all six flags False.
  ''' </summary>
  Public Sub New(
    ByVal Add As Boolean,
    ByVal Edit As Boolean,
    ByVal HasProformaData As Boolean,
    ByVal InclSpouse_IsNo As Boolean,
    ByVal TaxReturnStatusID_IsFinal As Boolean,
    ByVal VersionNoEquals1 As Boolean
  )
    _Add = Add
    _Edit = Edit
    _HasProformaData = HasProformaData
    _InclSpouse_IsNo = InclSpouse_IsNo
    _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
    _VersionNoEquals1 = VersionNoEquals1
  End Sub
End Structure
End Namespace
