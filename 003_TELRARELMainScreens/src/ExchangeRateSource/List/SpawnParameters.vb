' Spawn settings for the exchange rate source list screen, with both spawn call flags defaulting
' to false.
Imports RalnoRo.WinForms.Interfaces

Namespace ExchangeRateSource.List
Public Class SpawnParameters
  Implements ISpawnParameters

  Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
  Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class
End Namespace
