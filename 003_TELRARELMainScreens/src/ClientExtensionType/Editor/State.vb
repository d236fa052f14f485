' Holds an unchangeable record of the editor's state: add mode, edit mode, and whether the chosen
' extension type has an extension due day. The values can be set only through the constructor, so
' a State created with New State() has all three False.
Namespace ClientExtensionType.Editor
Public Structure State

  Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean, ByVal ExtensionTypeID_HasExtensionDueDay As Boolean)

    Me._Add = Add
    Me._Edit = Edit
    Me._ExtensionTypeID_HasExtensionDueDay = ExtensionTypeID_HasExtensionDueDay

  End Sub

  Public ReadOnly Property Add() As Boolean
    Get
      Return Me._Add
    End Get
  End Property
  Private _Add As Boolean
  Public ReadOnly Property Edit() As Boolean
    Get
      Return Me._Edit
    End Get
  End Property
  Private _Edit As Boolean
  Public ReadOnly Property ExtensionTypeID_HasExtensionDueDay() As Boolean
    Get
      Return Me._ExtensionTypeID_HasExtensionDueDay
    End Get
  End Property
  Private _ExtensionTypeID_HasExtensionDueDay As Boolean

End Structure
End Namespace
