' Holds an immutable set of flags describing the editor's mode and data conditions; the read-only
' properties can only be set through the constructor, so a default State has every flag False.
Namespace TaxDependentProvider.Editor
Public Structure State
   Public ReadOnly Property Add As Boolean
   Public ReadOnly Property Edit As Boolean
   Public ReadOnly Property HasProformaData As Boolean
   Public ReadOnly Property InclSpouse_IsNo As Boolean
   Public ReadOnly Property ProviderTypeID_IsNotUS As Boolean
   Public ReadOnly Property TaxReturnStatusID_IsFinal As Boolean

   ''' <summary>
   ''' Arguments are positional and all Boolean, so swapping two at a call site compiles without
   ''' error.
   ''' </summary>
   Public Sub New(Add As Boolean, Edit As Boolean, HasProformaData As Boolean, InclSpouse_IsNo As Boolean, ProviderTypeID_IsNotUS As Boolean, TaxReturnStatusID_IsFinal As Boolean)
      _Add = Add
      _Edit = Edit
      _HasProformaData = HasProformaData
      _InclSpouse_IsNo = InclSpouse_IsNo
      _ProviderTypeID_IsNotUS = ProviderTypeID_IsNotUS
      _TaxReturnStatusID_IsFinal = TaxReturnStatusID_IsFinal
   End Sub
End Structure
End Namespace
