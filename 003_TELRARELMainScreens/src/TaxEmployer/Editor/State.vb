' Holds an immutable snapshot of seven screen conditions as Booleans, set together through the
' constructor and read through read-only properties.
Option Explicit On
Option Infer Off
Option Strict On

Namespace TaxEmployer.Editor
 ''' <summary>
 ''' As a structure, a State is copied on each assignment, and a default State has all seven flags
 ''' False.
 ''' </summary>
 Public Structure State
  Private _Add As Boolean
  Private _Edit As Boolean
  Private _EmployerTypeID_IsNotOther As Boolean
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
  Public ReadOnly Property EmployerTypeID_IsNotOther As Boolean
   Get
    Return _EmployerTypeID_IsNotOther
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
  ''' The arguments map one to one, by position, onto the flags in declaration order. Because all of
  ''' them are Boolean, swapped arguments still compile.
  ''' </summary>
  Public Sub New(Add As Boolean, Edit As Boolean, EmployerTypeID_IsNotOther As Boolean, HasProformaData As Boolean, InclSpouse_IsNo As Boolean, TaxReturnStatusID_IsFinal As Boolean, VersionNoEquals1 As Boolean)
   _Add = Add
   _Edit = Edit
   _EmployerTypeID_IsNotOther = EmployerTypeID_IsNotOther
   _HasProformaData = HasProformaData
   _InclSpouse_IsNo = InclSpouse_IsNo
   _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
   _VersionNoEquals1 = VersionNoEquals1
  End Sub
 End Structure 'State
End Namespace 'TELRAREL.Main.Screens.TaxEmployer.Editor
