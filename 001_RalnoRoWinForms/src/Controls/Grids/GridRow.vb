Namespace Controls.Grids
	''' <summary>
	''' One row of a grid: its bound DataRow and its place in the grid. Made afresh for each event
	''' and each CurrentRow call.
	''' </summary>
	Public Class GridRow
		Private ReadOnly _grid As Grid
		Friend ReadOnly ViewRow As DataGridViewRow

		Friend Sub New(grid As Grid, viewRow As DataGridViewRow)
			_grid = grid
			Me.ViewRow = viewRow
		End Sub

		''' <summary>The bound row; Nothing for the new-row line before anything is typed in it.</summary>
		Public ReadOnly Property DataRow As DataRow
			Get
				Return TryCast(ViewRow.DataBoundItem, DataRowView)?.Row
			End Get
		End Property

		''' <summary>The column's value in this row; Nothing for DBNull or a column the data lacks.</summary>
		Default Public Property Value(column As GridColumn) As Object
			Get
				Dim row = DataRow
				If row IsNot Nothing AndAlso row.Table.Columns.Contains(column.ColumnName) Then
					If row.RowState = DataRowState.Deleted Then Return Nothing
					Return If(row.IsNull(column.ColumnName), Nothing, row(column.ColumnName))
				End If
				If ViewRow.DataGridView IsNot Nothing AndAlso ViewRow.DataGridView.Columns.Contains(column.ColumnName) Then
					Dim cellValue = ViewRow.Cells(column.ColumnName).Value
					Return If(IsDBNull(cellValue), Nothing, cellValue)
				End If
				Return Nothing
			End Get
			Set(value As Object)
				Dim row = DataRow
				If row IsNot Nothing AndAlso row.Table.Columns.Contains(column.ColumnName) Then
					row(column.ColumnName) = If(value, DBNull.Value)
				ElseIf ViewRow.DataGridView IsNot Nothing AndAlso ViewRow.DataGridView.Columns.Contains(column.ColumnName) AndAlso
					Not (ViewRow.IsNewRow AndAlso ViewRow.DataGridView.DataSource IsNot Nothing) Then
					' The new-row line of a bound grid holds nothing until its row is added (Mono throws
					' on a write there: Extension Types' X on the last added row left it current).
					ViewRow.Cells(column.ColumnName).Value = value
				End If
			End Set
		End Property

		''' <summary>
		''' The value to validate: what is being typed when the column's cell is in edit, as the cell takes
		''' it (a percent column's "40.0 %" is 0.4; text it cannot take, which never reaches the row, is Nothing), else Value.
		''' </summary>
		Public ReadOnly Property ValidationValue(column As GridColumn) As Object
			Get
				Dim view = ViewRow.DataGridView
				If view IsNot Nothing AndAlso view.IsCurrentCellInEditMode AndAlso view.CurrentCell.RowIndex = ViewRow.Index AndAlso
					view.Columns(view.CurrentCell.ColumnIndex).Name = column.ColumnName Then
					Dim edited = view.CurrentCell.EditedFormattedValue
					If edited Is Nothing OrElse (TypeOf edited Is String AndAlso String.IsNullOrWhiteSpace(CStr(edited))) Then Return Nothing
					Dim combo = TryCast(view.EditingControl, DataGridViewComboBoxEditingControl)
					If combo IsNot Nothing Then Return combo.SelectedValue
					Try
						' A figure outside its column's range is the figure typed, for the rules to judge.
						Dim textCell = TryCast(view.CurrentCell, Grid.TextCell)
						If textCell IsNot Nothing Then Return textCell.ParseText(edited, view.CurrentCell.InheritedStyle, Nothing, Nothing)
						Return view.CurrentCell.ParseFormattedValue(edited, view.CurrentCell.InheritedStyle, Nothing, Nothing)
					Catch ex As Exception
						Return Nothing
					End Try
				End If
				Return Value(column)
			End Get
		End Property

		''' <summary>The grid's new-row line.</summary>
		Public ReadOnly Property IsNewRow As Boolean
			Get
				Return ViewRow.IsNewRow
			End Get
		End Property

		''' <summary>A row added through the grid's new-row line since the data was last bound.</summary>
		Public ReadOnly Property IsAdded As Boolean
			Get
				Return IsNewRow OrElse _grid.IsUserAdded(DataRow)
			End Get
		End Property

	End Class
End Namespace
