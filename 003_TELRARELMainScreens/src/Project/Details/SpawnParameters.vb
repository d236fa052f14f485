' Carries parameters through the ISpawnParameters interface; assigning a ProjectID is what
' switches HasSpawnCallValue on.
Namespace Project.Details
Public Class SpawnParameters

    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    'spawn parameters
    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ProjectID As Integer? = Nothing
    Public Property ProjectID As Integer?

        Get
            Return _ProjectID
        End Get

        Set(value As Integer?)
            _ProjectID = value
            ' The flag only turns on: assigning Nothing later leaves it True, and
            ' HasVisibleFilterSpawnCallValue is not changed by this class.
            If value.HasValue Then HasSpawnCallValue = True
        End Set

    End Property

End Class
End Namespace
