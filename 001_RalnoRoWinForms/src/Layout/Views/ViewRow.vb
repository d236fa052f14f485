Namespace Layout.Views
''' <summary>
''' A row of a column, holding cells from left to right.
''' </summary>
Public Class ViewRow : Inherits BaseViewItem
    Public Property ViewCells As New List(Of ViewCell)
End Class
End Namespace
