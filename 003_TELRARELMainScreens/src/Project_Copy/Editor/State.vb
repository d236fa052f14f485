' Records whether the editor is adding a new project or editing one.
Namespace Project_Copy.Editor
Public Structure State
  Public ReadOnly Property Add As Boolean
  Public ReadOnly Property Edit As Boolean

  Public Sub New(Add As Boolean, Edit As Boolean)
    _Add = Add
    _Edit = Edit
  End Sub
End Structure
End Namespace
