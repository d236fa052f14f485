' Carries the two ISpawnParameters flags for the project price list, both starting False until a
' caller sets them.
Imports RalnoRo.WinForms.Interfaces

Namespace ProjectPrice.List
    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue
    End Class
End Namespace
