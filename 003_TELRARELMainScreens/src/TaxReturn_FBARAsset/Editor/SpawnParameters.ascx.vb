' Carries the values handed to the FBAR asset editor when it is spawned, through the
' ISpawnParameters contract. Both flags start False, and giving TaxReturnID a value raises
' HasSpawnCallValue.
Namespace TaxReturn_FBARAsset.Editor
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Sub New()
        Me.HasSpawnCallValue = False
        Me.HasVisibleFilterSpawnCallValue = False
    End Sub

#Region " Properties "

    Public Property HasSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue() As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxReturnID As Integer?
    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(value As Integer?)
            _TaxReturnID = value
            ' Setting Nothing does not reset the flag, so once it is True it stays True.
            If value.HasValue Then
                Me.HasSpawnCallValue = True
            End If
        End Set
    End Property

#End Region

End Class
End Namespace
