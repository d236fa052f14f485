' Supplies ISpawnParameters with both spawn-call flags at their default of False.
Imports RalnoRo.WinForms.Interfaces

Namespace ExcelImport_ExchangeRate.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class
End Namespace
