' Immutable value carrying a single flag: whether the grid has no data.
Namespace Project.List
Public Structure State

    Public ReadOnly Property [HasNoGridData] As Boolean

    Public Sub New(ByVal HasNoGridData As Boolean)

        Me.HasNoGridData = HasNoGridData

    End Sub

End Structure
End Namespace
