' Carries the tax return ID handed to the editor when it opens. Setting a non-null ID also sets
' HasSpawnCallValue, which stays True even if the ID is later set back to Nothing.
Option Explicit On
Option Infer Off
Option Strict On
Imports RalnoRo.WinForms.Interfaces


Namespace TaxReturn_HSADistribution.Editor


Public Class SpawnParameters
  Implements ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

  Private _TaxReturnID As Integer? = Nothing
  Public Property TaxReturnID As Integer?
    Get
      Return _TaxReturnID
    End Get
    Set(value As Integer?)
      _TaxReturnID = value
      If value.HasValue Then HasSpawnCallValue = True
    End Set
  End Property

End Class

End Namespace
