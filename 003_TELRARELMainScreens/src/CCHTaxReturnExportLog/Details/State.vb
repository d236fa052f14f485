Namespace CCHTaxReturnExportLog.Details

  ''' <summary>
  ''' The screen flags BusinessLogic works out in GetState. Values are set only through the
  ''' constructor, whose arguments are in the alphabetical order of the flags.
  ''' </summary>
  Public Structure State

    Public ReadOnly Property IsCCHTaxReturnExportTab As Boolean

    Public Sub New(ByVal IsCCHTaxReturnExportTab As Boolean)
      _IsCCHTaxReturnExportTab = IsCCHTaxReturnExportTab
    End Sub

  End Structure

End Namespace
