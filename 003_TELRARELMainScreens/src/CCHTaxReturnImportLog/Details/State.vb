Namespace CCHTaxReturnImportLog.Details

  ''' <summary>
  ''' The screen flags BusinessLogic works out in GetState. Values are set only through the
  ''' constructor, whose arguments are in the alphabetical order of the flags.
  ''' </summary>
  Public Structure State

    Public ReadOnly Property HasInvalidGrid As Boolean
    Public ReadOnly Property IsCCHTaxReturnImportTab As Boolean

    Public Sub New(ByVal HasInvalidGrid As Boolean, ByVal IsCCHTaxReturnImportTab As Boolean)
      _HasInvalidGrid = HasInvalidGrid
      _IsCCHTaxReturnImportTab = IsCCHTaxReturnImportTab
    End Sub

  End Structure

End Namespace
