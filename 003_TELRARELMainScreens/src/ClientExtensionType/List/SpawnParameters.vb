' Carries two Boolean flags that satisfy the ISpawnParameters interface, and each one starts as
' False until a caller sets it.
Namespace ClientExtensionType.List
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    ''' <summary>
    ''' Both flags stay False until assigned after construction.
    ''' </summary>
    Public Sub New()
        HasSpawnCallValue = False
        HasVisibleFilterSpawnCallValue = False
    End Sub

End Class
End Namespace
