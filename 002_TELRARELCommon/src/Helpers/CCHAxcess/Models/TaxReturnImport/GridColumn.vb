' Pairs a column name with its index, held as text, for lookups in Grid.
Namespace Helpers.CCHAxcess.Models.TaxReturnImport

  Public Class GridColumn
    Property Index As String
    Property ColumnName As String

    ''' <summary>
    ''' Grid.AddColumn passes an Integer index, which is turned into text here. Later lookups
    ''' compare that text.
    ''' </summary>
    Public Sub New(ByVal index As String, ByVal columnName As String)

      Me.Index = index
      Me.ColumnName = columnName
    End Sub
  End Class

End Namespace
