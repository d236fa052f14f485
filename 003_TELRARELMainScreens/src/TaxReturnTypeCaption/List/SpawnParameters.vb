' Implements ISpawnParameters with two settable flags that both start as False until a caller sets
' them.
Option Explicit On
Option Strict On
Option Infer Off

Imports RalnoRo.WinForms.Interfaces

Namespace TaxReturnTypeCaption.List

    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    End Class

End Namespace
