' Read-only value holding one flag, set only through the constructor, that tells whether the grid
' has no data.
Namespace TaxReturn_PendingProforma.List
  Public Structure State
    Private _HasNoGridData As Boolean

    Public ReadOnly Property HasNoGridData() As Boolean
      Get
        Return _HasNoGridData
      End Get
    End Property

    Public Sub New(ByVal HasNoGridData As Boolean)
      _HasNoGridData = HasNoGridData
    End Sub
  End Structure

End Namespace
