Namespace Layout.Views
''' <summary>
''' A band of the screen (one row of the screen panel) split into columns.
''' </summary>
Public Class ViewSection : Inherits BaseViewItem
    Public ReadOnly Property ViewColumns As New List(Of ViewColumn)
    Public Sub AddViewColumn(column As ViewColumn)
        ViewColumns.Add(column)
    End Sub
End Class
End Namespace
