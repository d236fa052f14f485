' Spawn parameters for the exchange-rate import details screen, with both spawn-call flags fixed
' at false.
Imports RalnoRo.WinForms.Interfaces

Namespace ExchangeRateImport.Details
Public Class SpawnParameters : Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Sub New()
    End Sub

End Class
End Namespace
