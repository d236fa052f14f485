' Spawn parameters for the list screen. The constructor sets both flags to False, meaning no spawn
' call value and no visible filter value, and both stay writable for callers.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturn_PendingProforma.List
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Sub New()

        MyBase.New()

        HasSpawnCallValue = False

        HasVisibleFilterSpawnCallValue = False

    End Sub

    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

End Class
End Namespace
