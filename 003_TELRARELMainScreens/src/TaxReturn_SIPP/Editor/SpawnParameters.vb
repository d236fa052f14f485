Namespace TaxReturn_SIPP.Editor
Public Class SpawnParameters
  Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

  Public Sub New()
    MyBase.New()
    ' Both flags start False, so a new instance reports no values until TaxReturnID is given one.
    HasSpawnCallValue = false
    HasVisibleFilterSpawnCallValue = False
  End Sub

  Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
  ''' <summary>
  ''' No code in this class sets this flag True.
  ''' </summary>
  Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

  ''' <summary>
  ''' Assigning Nothing never resets HasSpawnCallValue; once a value has been given, it stays True.
  ''' </summary>
  Public Property TaxReturnID As integer?
    Get
      Return _TaxReturnID
    End Get
    Set(value As integer?)
      ' The field is written before the Nothing check, so assigning Nothing still clears the
      ' stored ID while the flag keeps its value.
      _TaxReturnID = value
      If value Is Nothing Then Return
      HasSpawnCallValue = True
    End Set
  End Property
  Private _TaxReturnID As integer? = Nothing

End Class
End Namespace
