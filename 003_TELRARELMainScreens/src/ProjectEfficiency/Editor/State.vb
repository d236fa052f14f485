' Immutable add/edit flags, built by BusinessLogic.GetState from whether an ID is held.
Namespace ProjectEfficiency.Editor
    Public Structure State
        Public ReadOnly Property Add As Boolean

        Public ReadOnly Property Edit As Boolean

        Public Sub New(add As Boolean, edit As Boolean)
            _Add = add
            _Edit = edit
        End Sub
    End Structure
End Namespace
