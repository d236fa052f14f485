Namespace Layout.Views
''' <summary>
''' A column of a section, holding rows from top to bottom.
''' </summary>
Public Class ViewColumn : Inherits BaseViewItem
    Public ReadOnly Property ViewRows As New List(Of ViewRow)
    Public Sub AddViewRow(row As ViewRow)
        ViewRows.Add(row)
    End Sub
    ''' <summary>Adds an empty row of the default size.</summary>
    Public Sub AddRow()
        AddViewRow(New ViewRow)
    End Sub
End Class
End Namespace
