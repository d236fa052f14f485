' Carries the tax return the ISA editor is opened for, and records whether an opening value was
' supplied.
Namespace TaxReturn_ISA.Editor

Public Class SpawnParameters
    Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

    Public Sub New()

        ' Both flags start False until a value is assigned.
        Me.HasSpawnCallValue = False
        Me.HasVisibleFilterSpawnCallValue = False

    End Sub

    Public Property HasSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue
    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

    Private _TaxReturnID As Integer?
    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(value As Integer?)
            _TaxReturnID = value
            ' Only a non-Nothing value sets the flag, and setting Nothing later leaves it True.
            If value.HasValue Then
                Me.HasSpawnCallValue = True
            End If
        End Set
    End Property

End Class

End Namespace
