Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI
Imports Xunit

''' <summary>
''' Each test builds its own Grid through NewGrid, holding two rows (ITEMID 1 "One" and ITEMID 2
''' "Two"). It then drives the inner DataGridView directly, so no screen, form or data layer is
''' needed.
''' </summary>
Public Class GridTests
    ' Shaped like a screen's Fields: the standard state columns, a key, a text column and a button.
    Private Structure Grid_Columns
        ''' <summary>
        ''' These properties are Shared, so every call to NewGrid replaces all five with new
        ''' instances. That is why the next grid still starts at Edit after the ButtonClick test
        ''' disables EditButton. The Grid is handed only this type, yet the view's column Tags come
        ''' back as these same objects.
        ''' </summary>
        Public Shared Property COLUMN_ISDELETED As GridColumn
        Public Shared Property COLUMN_HASCHANGED As GridColumn
        Public Shared Property ItemID As GridColumn
        Public Shared Property ItemName As GridColumn
        Public Shared Property EditButton As GridColumn
    End Structure

    Private Shared Function NewGrid() As Grid
        ' Both state columns are AlwaysHidden, and the display-order test expects them after the
        ' shown column and the pinned column.
        Grid_Columns.COLUMN_ISDELETED = New GridColumn("COLUMN_ISDELETED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden)
        Grid_Columns.COLUMN_HASCHANGED = New GridColumn("COLUMN_HASCHANGED", ColumnType.Text, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.AlwaysHidden)
        ' The key column gets no caption or permission here, and the view shows it hidden.
        Grid_Columns.ItemID = New GridColumn("ITEMID", ColumnType.Key)
        Grid_Columns.ItemName = New GridColumn("ITEMNAME", ColumnType.Text, "Name", 90, PinnedColumnPosition.None, PermissionType.Edit, False, False, True)
        ' Being pinned right, this column lands at DisplayIndex 1, straight after ITEMNAME, which
        ' is the only other shown column.
        Grid_Columns.EditButton = New GridColumn("GRID_EDITBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Edit, True)
        Dim grid As New Grid("Grid", GetType(Grid_Columns), "ITEMID", PermissionType.Edit)
        Dim table As New DataTable
        table.Columns.Add("ITEMID", GetType(Integer))
        table.Columns.Add("ITEMNAME", GetType(String))
        ' The state flags default to False, so rows added with only an ID and a name start
        ' unchanged and undeleted. The edit test relies on row 0 keeping False.
        table.Columns.Add(New DataColumn("COLUMN_ISDELETED", GetType(Boolean)) With {.DefaultValue = False})
        table.Columns.Add(New DataColumn("COLUMN_HASCHANGED", GetType(Boolean)) With {.DefaultValue = False})
        ' Row index 0 holds ID 1 and index 1 holds ID 2; the assertions below trace IDs from these
        ' positions.
        table.Rows.Add(1, "One")
        table.Rows.Add(2, "Two")
        grid.RefreshGrid(table, Nothing)
        ' Column permissions take effect only once applied. The ButtonClick test calls this again
        ' after changing a column's design permission.
        grid.ControlPermissions.ApplyPermissionType()
        Return grid
    End Function

    Private Shared Function View(grid As Grid) As DataGridView
        ' Single throws if the Grid holds no DataGridView, or more than one.
        Return grid.Controls.OfType(Of DataGridView).Single
    End Function

    ''' <summary>
    ''' OnCellContentClick is protected, so it is invoked by reflection. This raises
    ''' CellContentClick as a click would, without a shown form or mouse input.
    ''' </summary>
    Private Shared Sub ClickCell(grid As Grid, column As Integer, row As Integer)
        GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(View(grid), {New DataGridViewCellEventArgs(column, row)})
    End Sub

    <Fact>
    Public Sub Initialise_BuildsColumnsFromGridColumnsType()
        Using grid = NewGrid()
            Dim columns = View(grid).Columns
            ' The grid's columns are the Grid_Columns instances, in display order: the right-pinned
            ' button after the shown ones, the never-shown ones last (Mono scrolls by index).
            Assert.Equal({Grid_Columns.ItemName, Grid_Columns.EditButton, Grid_Columns.COLUMN_ISDELETED, Grid_Columns.COLUMN_HASCHANGED, Grid_Columns.ItemID},
                         columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Tag))
            Assert.False(columns("ITEMID").Visible)
            Assert.False(columns("ITEMNAME").ReadOnly)
            Assert.Equal(1, columns("GRID_EDITBUTTON").DisplayIndex)
            ' Two is exactly the table's two rows, so the view holds no extra new-row line here.
            Assert.Equal(2, View(grid).Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub Edit_MarksRowChangedAndRaisesGridChanged()
        Using grid = NewGrid()
            Dim changed As GridRow = Nothing
            Dim column As GridColumn = Nothing
            AddHandler grid.GridChanged, Sub(s, r) changed = r
            AddHandler grid.CellValueChanged, Sub(s, c, r) column = c
            ' Setting the cell through the view is enough to pass through the grid's own change
            ' handling and raise both events.
            View(grid).Rows(1).Cells("ITEMNAME").Value = "Second"
            ' Row index 1 is the ID 2 row, so the GridRow handed to GridChanged reads 2.
            Assert.Equal(2, changed.Value(Grid_Columns.ItemID))
            Assert.Same(Grid_Columns.ItemName, column)
            Assert.True(CBool(grid.Data.Rows(1)("COLUMN_HASCHANGED")))
            ' Only the edited row is flagged; the untouched row keeps its default False.
            Assert.False(CBool(grid.Data.Rows(0)("COLUMN_HASCHANGED")))
            Assert.True(grid.IsDirty)
        End Using
    End Sub

    <Fact>
    Public Sub Edit_WhileEventsSuppressed_RaisesNothing()
        Using grid = NewGrid()
            Dim raised = False
            AddHandler grid.GridChanged, Sub(s, r) raised = True
            ' IsSuppressEvents is a shared setting. The Finally turns it back off even if the edit
            ' throws, so later tests run with events on.
            RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = True
            Try
                View(grid).Rows(0).Cells("ITEMNAME").Value = "First"
            Finally
                RalnoRo.WinForms.Settings.WFSV.IsSuppressEvents = False
            End Try
            Assert.False(raised)
            ' Change tracking still runs while events are off; only the event itself is held back.
            Assert.True(CBool(grid.Data.Rows(0)("COLUMN_HASCHANGED")))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteCurrentRow_RemovesTheRowFromViewAndData()
        Using grid = NewGrid()
            ' The row left current afterwards is ID 2, so the deleted row is the ID 1 row.
            ' SelectRow therefore takes the key value here, not the row index.
            grid.SelectRow(1)
            grid.DeleteCurrentRow()
            Assert.Equal(1, View(grid).Rows.Count)
            ' The data row itself leaves the table, rather than only being flagged in
            ' COLUMN_ISDELETED.
            Assert.Equal(1, grid.Data.Rows.Count)
            Assert.Equal(2, grid.CurrentRow.Value(Grid_Columns.ItemID))
        End Using
    End Sub

    <Fact>
    Public Sub ButtonColumn_RaisesButtonClickWithItsName()
        Using grid = NewGrid()
            Dim clicked As String = Nothing
            ' The handler records the column name and the row ID; a click on row 0 gives
            ' "GRID_EDITBUTTON:1".
            AddHandler grid.ButtonClick, Sub(s, name, r) clicked = name & ":" & r.Value(Grid_Columns.ItemID)
            Dim index = View(grid).Columns("GRID_EDITBUTTON").Index
            ClickCell(grid, index, 0)
            Assert.Equal("GRID_EDITBUTTON:1", clicked)
            ' The grid holds this same GridColumn instance. Setting its design permission to
            ' Disabled and reapplying the grid's permissions therefore stops the button raising
            ' ButtonClick.
            Grid_Columns.EditButton.ControlPermissions.DesignPermissionType = PermissionType.Disabled
            grid.ControlPermissions.ApplyPermissionType()
            clicked = Nothing
            ClickCell(grid, index, 0)
            Assert.Null(clicked)
        End Using
    End Sub
End Class
