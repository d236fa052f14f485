' Holds the optional IDs passed in when the editor is opened. Giving either ID a value sets
' HasSpawnCallValue, which the screen can read through ISpawnParameters.
Namespace TaxDividend_US.Editor
Public Class SpawnParameters
  Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

  Private _TaxDividendID As Integer?
  Public Property TaxDividendID As Integer?
    Get
      Return _TaxDividendID
    End Get
    Set(ByVal Value As Integer?)
      _TaxDividendID = Value
      ' The flag is never reset. Setting 5 and then Nothing leaves the ID empty but
      ' HasSpawnCallValue still True.
      If Value.HasValue Then HasSpawnCallValue = True
    End Set
  End Property

  Private _TaxReturnID As Integer?
  Public Property TaxReturnID As Integer?
    Get
      Return _TaxReturnID
    End Get
    Set(ByVal Value As Integer?)
      _TaxReturnID = Value
      If Value.HasValue Then HasSpawnCallValue = True
    End Set
  End Property

End Class
End Namespace
