' Immutable set of four flags (Add, CanNotEditProjectQuality, Edit, IsProjectComplete), fixed by
' the constructor and exposed only as read-only properties.
Namespace ProjectQuality.Editor
  Public Structure State
    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property CanNotEditProjectQuality As Boolean
    Public ReadOnly Property Edit As Boolean
    Public ReadOnly Property IsProjectComplete As Boolean

    Public Sub New(Add As Boolean, CanNotEditProjectQuality As Boolean, Edit As Boolean, IsProjectComplete As Boolean)
      _Add = Add
      _CanNotEditProjectQuality = CanNotEditProjectQuality
      _Edit = Edit
      _IsProjectComplete = IsProjectComplete
    End Sub
  End Structure
End Namespace
