' Immutable value carrying one flag, HasInvalidGrid, fixed by the constructor and only readable
' afterwards.
Namespace ProjectQuality_TeamMemberPerformance.Details
    Public Structure State

#Region "Declarations"
        Public ReadOnly Property HasInvalidGrid As Boolean

#End Region

#Region "Constructors"
        Public Sub New(ByVal HasInvalidGrid As Boolean)
            Me.HasInvalidGrid = HasInvalidGrid
        End Sub
#End Region

    End Structure
End Namespace
