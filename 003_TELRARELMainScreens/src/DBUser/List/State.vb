Namespace DBUser.List

  ''' <summary>
  ''' The screen flags BusinessLogic works out in GetState. Values are set only through the
  ''' constructor, whose arguments are in the alphabetical order of the flags.
  ''' </summary>
  Public Structure State

    Public ReadOnly Property HasNoGridData As Boolean

    Public Sub New(ByVal HasNoGridData As Boolean)
      _HasNoGridData = HasNoGridData
    End Sub

  End Structure

End Namespace
