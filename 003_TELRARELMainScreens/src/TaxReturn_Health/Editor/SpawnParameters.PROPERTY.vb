' Carries the values a caller passes when it opens the editor. Assigning a non-Nothing TaxReturnID
' also sets HasSpawnCallValue.
Namespace TaxReturn_Health.Editor
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Sub New()
        Me.HasSpawnCallValue = False
        Me.HasVisibleFilterSpawnCallValue = False
    End Sub

    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxReturnID As Integer? = Nothing
    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(ByVal value As Integer?)
            _TaxReturnID = value
            ' The flag is only ever set to True. Assigning Nothing later doesn't clear it.
            If value IsNot Nothing Then HasSpawnCallValue = True
        End Set
    End Property

End Class
End Namespace
