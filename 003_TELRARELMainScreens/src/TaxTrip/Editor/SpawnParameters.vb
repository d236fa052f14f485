' Carries the optional IDs a caller hands to the tax trip editor, and flags whether any was
' supplied. Both flags start False.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxTrip.Editor
Public Class SpawnParameters
    Implements ISpawnParameters

    Public Sub New()
        MyBase.New
        Me.HasSpawnCallValue = False
        Me.HasVisibleFilterSpawnCallValue = False
    End Sub

    Public Property HasSpawnCallValue As Boolean Implements ISpawnParameters.HasSpawnCallValue

    Public Property HasVisibleFilterSpawnCallValue As Boolean Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

    Public Property TaxReturnID As Integer?
        Get
            Return _TaxReturnID
        End Get
        Set(Value As Integer?)
            _TaxReturnID = Value
            ' Clearing an ID back to Nothing does not reset HasSpawnCallValue. Once either ID has
            ' held a value, the flag stays True, even if both IDs are now Nothing.
            If Value IsNot Nothing Then
                Me.HasSpawnCallValue = True
            End If
        End Set
    End Property
    Private _TaxReturnID As Integer? = Nothing

    Public Property TaxTripID As Integer?
        Get
            Return _TaxTripID
        End Get
        Set(Value As Integer?)
            _TaxTripID = Value
            If Value IsNot Nothing Then
                Me.HasSpawnCallValue = True
            End If
        End Set
    End Property
    Private _TaxTripID As Integer? = Nothing

End Class
End Namespace
