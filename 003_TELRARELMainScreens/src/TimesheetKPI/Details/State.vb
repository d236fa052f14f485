' Immutable value recording whether a grid is invalid, set only through its constructor.
Namespace TimesheetKPI.Details
    Public Structure State

#Region "Properties"

        Public ReadOnly Property HasInvalidGrid As Boolean
#End Region

        Public Sub New(ByVal HasInvalidGrid As Boolean)
            Me.HasInvalidGrid = HasInvalidGrid
        End Sub
    End Structure
End Namespace
