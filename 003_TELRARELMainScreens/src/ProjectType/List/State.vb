' Read-only value recording whether the grid has no data.
Namespace ProjectType.List

Public Structure State

    Public ReadOnly Property HasNoGridData As Boolean

    Public Sub New(noGridData As Boolean)
        _HasNoGridData = noGridData
    End Sub

End Structure

End Namespace
