' Carries the values used to open the tax-return start editor. Setting either ID to a value marks
' the parameters as carrying a spawn value.
Namespace TaxReturn_Start.Editor
    Public Class SpawnParameters
        Implements RalnoRo.WinForms.Interfaces.ISpawnParameters

        ''' <summary>
        ''' Only the ID setters below change this, and they only ever set it to True.
        ''' </summary>
        Public Property HasSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasSpawnCallValue

        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements RalnoRo.WinForms.Interfaces.ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _ClientID As Integer?
        Public Property ClientID As Integer?
            Get
                Return Me._ClientID
            End Get
            Set(ByVal value As Integer?)
                Me._ClientID = value
                ' Assigning Nothing stores Nothing but leaves HasSpawnCallValue as it was, so the
                ' flag stays True once either ID has held a value.
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

        Private _TaxReturnID As Integer?
        Public Property TaxReturnID As Integer?
            Get
                Return Me._TaxReturnID
            End Get
            Set(ByVal value As Integer?)
                Me._TaxReturnID = value
                If value.HasValue Then
                    Me.HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class
End Namespace
