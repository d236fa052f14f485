' Immutable value holding one flag, set only through its constructor.
Namespace Project_DIRKPIPerformanceByTeamMember.Details
Public Structure State
    Public ReadOnly Property HasInvalidGrid As Boolean

    Public Sub New(ByVal HasInvalidGrid As Boolean)
        Me.HasInvalidGrid = HasInvalidGrid
    End Sub

End Structure
End Namespace
