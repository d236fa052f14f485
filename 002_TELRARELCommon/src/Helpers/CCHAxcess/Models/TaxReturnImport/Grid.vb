Imports System.Collections.Generic
Imports System.Linq
Namespace Helpers.CCHAxcess.Models.TaxReturnImport

  Public Class Grid
    ''' <summary>
    ''' Created with the instance, so Columns is never Nothing.
    ''' </summary>
    Private _Columns As New List(Of GridColumn)

    ''' <summary>
    ''' Gets the Column collection
    ''' </summary>

    ''' <value>A list of <see cref="GridColumn">GridColumn</see> objects</value>

    Public ReadOnly Property Columns As List(Of GridColumn)
      Get
        ' This is the live list, so callers can add or remove columns directly without going
        ' through AddColumn.
        Return _Columns
      End Get
    End Property

    ''' <summary>
    ''' Adds columns to the collection
    ''' </summary>
    ''' <param name="index">The column index</param>
    ''' <param name="columnName">The column name</param>
    Public Sub AddColumn(ByVal index As Integer, ByVal columnName As String)
      ' The Integer index is converted to the column's String Index, e.g. 3 becomes "3".
      ' Duplicates are not rejected, and lookups return the first column added.
      Columns.Add(New GridColumn(index, columnName))
    End Sub

    ''' <summary>
    ''' Returns the <see cref="GridColumn.ColumnName">ColumnName</see> of the <see cref="GridColumn">GridColumn</see> with the <see cref="GridColumn.Index">Index</see> specified
    ''' </summary>
    ''' <param name="index">The column index to search for</param>

    ''' <returns>If the index is found, returns the <see cref="GridColumn.ColumnName">ColumnName</see> of the <see cref="GridColumn">GridColumn</see>, otherwise returns Nothing</returns>
    Public Function GetColumnName(ByVal index As String) As String
      ' Matching is exact text, so "03" does not find a column stored as "3". In VB string
      ' comparison Nothing and "" count as equal. An unmatched index returns Nothing.
      Dim col As GridColumn = Columns.FirstOrDefault(Function(x) x.Index = index)
      Return col?.ColumnName
    End Function


    ''' <summary>
    ''' Returns the <see cref="GridColumn.Index">Index</see> of the <see cref="GridColumn">GridColumn</see> with the <see cref="GridColumn.ColumnName">Column Name</see> specified
    ''' </summary>

    ''' <param name="columnName">The Column Name to search for</param>

    ''' <returns>If the column name is found, returns the <see cref="GridColumn.Index">Index</see> of the <see cref="GridColumn">GridColumn</see>, otherwise returns Nothing</returns>
    Public Function GetIndex(columnName As String) As String
      ' Same rules as GetColumnName. When two columns share a name, the first one added wins.
      Dim col As GridColumn = Columns.FirstOrDefault(Function(x) x.ColumnName = columnName)
      Return col?.Index
    End Function
  End Class

End Namespace
