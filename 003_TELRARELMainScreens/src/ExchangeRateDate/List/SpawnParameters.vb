' Holds the two ISpawnParameters flags, HasSpawnCallValue and HasVisibleFilterSpawnCallValue,
' which both start False until a caller sets them.
Namespace ExchangeRateDate.List

    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class


End Namespace
