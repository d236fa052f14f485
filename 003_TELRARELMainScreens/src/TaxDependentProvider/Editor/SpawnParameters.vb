' Carries the provider and tax return ids passed when the editor is opened, and records whether
' any id was supplied.
Namespace TaxDependentProvider.Editor
Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxDependentProviderID As Integer? = Nothing
    Private _TaxReturnID As Integer? = Nothing

    Public Property TaxDependentProviderID As Integer?
        Get
            Return Me._TaxDependentProviderID
        End Get
        Set(value As Integer?)
            ' Assigning a value sets HasSpawnCallValue to True, but assigning Nothing never clears
            ' it. The flag therefore stays True once either id has held a value.
            Me._TaxDependentProviderID = value
            If value.HasValue Then
                Me.HasSpawnCallValue = True
            End If
        End Set
    End Property

    Public Property TaxReturnID As Integer?
        Get
            Return Me._TaxReturnID
        End Get
        Set(value As Integer?)
            Me._TaxReturnID = value
            If value.HasValue Then
                Me.HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class
End Namespace
