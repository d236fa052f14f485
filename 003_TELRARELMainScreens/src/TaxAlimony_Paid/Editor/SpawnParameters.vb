' Carries the record IDs passed in when the editor is opened. Assigning a value to either ID sets
' HasSpawnCallValue to True. Assigning Nothing leaves the flag as it was, so once set it stays
' True.
Imports RalnoRo.WinForms.Interfaces

Namespace TaxAlimony_Paid.Editor

    Public Class SpawnParameters
        Implements ISpawnParameters

        Public Property HasSpawnCallValue As Boolean = False Implements ISpawnParameters.HasSpawnCallValue
        ''' <summary>
        ''' Nothing in this class sets this flag; it keeps its False default unless assigned from
        ''' outside.
        ''' </summary>
        Public Property HasVisibleFilterSpawnCallValue As Boolean = False Implements ISpawnParameters.HasVisibleFilterSpawnCallValue

        Private _TaxAlimonyID As Integer? = Nothing
        Private _TaxReturnID As Integer? = Nothing

        Public Property TaxAlimonyID As Integer?
            Get
                Return _TaxAlimonyID
            End Get
            Set(value As Integer?)
                _TaxAlimonyID = value
                ' One-way latch: a value turns the flag on, but Nothing never turns it back off.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

        Public Property TaxReturnID As Integer?
            Get
                Return _TaxReturnID
            End Get
            Set(value As Integer?)
                _TaxReturnID = value
                ' Either ID alone is enough to mark the spawn call as carrying a value.
                If value.HasValue Then
                    HasSpawnCallValue = True
                End If
            End Set
        End Property

    End Class

End Namespace
