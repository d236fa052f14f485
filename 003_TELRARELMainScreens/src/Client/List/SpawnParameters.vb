' Supplies the two ISpawnParameters flags as settable properties; both start as False unless the
' caller sets them.
Option Explicit On
Option Infer On
Option Strict On
Imports RalnoRo.WinForms.Interfaces

Namespace Client.List
    Public Class SpawnParameters
        Implements ISpawnParameters
        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class
End Namespace
