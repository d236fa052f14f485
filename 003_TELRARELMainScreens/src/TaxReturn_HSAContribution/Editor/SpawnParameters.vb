' Carries the tax return ID given when this editor is spawned, and flags through the interface
' whether a spawn value was supplied.
Namespace TaxReturn_HSAContribution.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters
        Public Property HasSpawnCallValue As Boolean = False _
            Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False _
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _TaxReturnID As Integer? = Nothing

        ''' <summary>
        ''' Setting a non-Nothing ID raises HasSpawnCallValue; setting Nothing stores it but leaves
        ''' the flag as it was, so once raised the flag stays True.
        ''' </summary>
        Public Property TaxReturnID As Integer?
            Set(value As Integer?)
                _TaxReturnID = value
                If value IsNot Nothing Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
            Get
                Return _TaxReturnID
            End Get
        End Property

    End Class
End Namespace
