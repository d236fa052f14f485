' Carries values for opening the project quality editor; setting ProjectQualityID to a value also
' sets HasSpawnCallValue.
Imports RalnoRo.WinForms.Interfaces

Namespace ProjectQuality.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _ProjectQualityID As Integer? = Nothing
    Public Property ProjectQualityID As Integer?
        Get
            Return _ProjectQualityID
        End Get
        Set
            _ProjectQualityID = Value
            ' Assigning Nothing leaves the flag as it was, because this setter never resets it to
            ' False.
            If Value.HasValue Then
                HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
