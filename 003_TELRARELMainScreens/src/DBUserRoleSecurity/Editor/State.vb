Namespace DBUserRoleSecurity.Editor

  ''' <summary>
  ''' The screen flags BusinessLogic works out in GetState. Values are set only through the
  ''' constructor, whose arguments are in the alphabetical order of the flags.
  ''' </summary>
  Public Structure State

    Public ReadOnly Property Add As Boolean
    Public ReadOnly Property Edit As Boolean

    Public Sub New(ByVal Add As Boolean, ByVal Edit As Boolean)
      _Add = Add
      _Edit = Edit
    End Sub

  End Structure

End Namespace
