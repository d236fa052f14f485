Imports RalnoRo.WinForms.Controls.Grids
Imports RalnoRo.WinForms.Security
Imports Telerik.WinControls.UI
Imports Xunit

''' <summary>
''' The grid's rules for which cells take typing, which columns are buttons, and the new-row line,
''' on columns declared as the screens' Fields declare them.
''' </summary>
Public Class GridEditingTests
    ' An in-cell list (In Role KPI, Workflow Status): no column opens the row on a double-click.
    Private Structure List_Columns
        Public Shared Property ItemID As GridColumn
        Public Shared Property ItemName As GridColumn
        Public Shared Property Days As GridColumn
        Public Shared Property IsActive As GridColumn
        Public Shared Property OpenLink As GridColumn
        Public Shared Property Actions As GridColumn
    End Structure

    ' A list whose rows open on a double-click (Team Leave, Legacy Projects).
    Private Structure Opening_Columns
        Public Shared Property ItemID As GridColumn
        Public Shared Property ItemName As GridColumn
        Public Shared Property Days As GridColumn
        Public Shared Property EditButton As GridColumn
    End Structure

    Private Shared Function Table() As DataTable
        Dim data As New DataTable
        data.Columns.Add("ITEMID", GetType(Integer))
        data.Columns.Add("ITEMNAME", GetType(String))
        data.Columns.Add("DAYS", GetType(Integer))
        data.Columns.Add("ISACTIVE", GetType(Boolean))
        data.Rows.Add(1, "One", 5, True)
        data.Rows.Add(2, "Two", 6, False)
        Return data
    End Function

    Private Shared Function ListGrid() As Grid
        List_Columns.ItemID = New GridColumn("ITEMID", ColumnType.NumericTextBox, Nothing, Nothing, PinnedColumnPosition.None, PermissionType.Hidden)
        List_Columns.ItemName = New GridColumn("ITEMNAME", ColumnType.TextBox, "Name", Nothing, PinnedColumnPosition.None, PermissionType.ReadOnly)
        List_Columns.Days = New GridColumn("DAYS", ColumnType.NumericTextBox, "Days", 60, PinnedColumnPosition.None, PermissionType.Editable, False, False, False, True)
        List_Columns.IsActive = New GridColumn("ISACTIVE", ColumnType.CheckBox, "Active?", 60, PinnedColumnPosition.None, PermissionType.Default)
        List_Columns.OpenLink = New GridColumn("GRID_OPENBUTTON", ColumnType.Hyperlink, ">>", 29, PinnedColumnPosition.Right, PermissionType.AuthenticatedUser)
        List_Columns.Actions = New GridColumn("GridDropdownButton", ColumnType.DropDown, "Related Actions >>", 118, PinnedColumnPosition.Right, PermissionType.Universal,
                                              dropDownButtonMenuItems:=New List(Of DropDownButtonMenuItem) From {New DropDownButtonMenuItem("GRID_APPROVEBUTTON", "Approve")})
        Dim grid As New Grid("Grid", GetType(List_Columns), "ITEMID", PermissionType.Editable)
        grid.RefreshGrid(Table(), Nothing)
        grid.ControlPermissions.ApplyPermissionType()
        Return grid
    End Function

    Private Shared Function View(grid As Grid) As DataGridView
        Return grid.Controls.OfType(Of DataGridView).Single
    End Function

    <Fact>
    Public Sub Columns_TakeTypingWhereTheirAndTheGridsPermissionsAllow()
        Using grid = ListGrid()
            Dim columns = View(grid).Columns
            ' Declared Editable (In Role KPI's days) or with no permission (Workflow Status' ticks,
            ' the "Selected?" boxes) in an editable grid: typed into; declared ReadOnly: not.
            Assert.False(columns("DAYS").ReadOnly)
            Assert.False(columns("ISACTIVE").ReadOnly)
            Assert.True(columns("ITEMNAME").ReadOnly)
            ' The grid's later permission, as the screens set it once loaded, lifts no read-only column.
            grid.ControlPermissions.DependencyPermissionType = PermissionType.Enabled
            Assert.True(columns("ITEMNAME").ReadOnly)
            Assert.False(columns("DAYS").ReadOnly)
            ' A grid made read-only takes no typing.
            grid.ControlPermissions.DependencyPermissionType = PermissionType.ReadOnly
            Assert.True(columns("DAYS").ReadOnly)
        End Using
        Opening_Columns.ItemID = New GridColumn("ITEMID", ColumnType.Key)
        Opening_Columns.ItemName = New GridColumn("ITEMNAME", ColumnType.TextBox, "Name", Nothing, PinnedColumnPosition.None, PermissionType.Edit, False, False, True)
        Opening_Columns.Days = New GridColumn("DAYS", ColumnType.NumericTextBox, "Days", 60, PinnedColumnPosition.None, PermissionType.Edit)
        Opening_Columns.EditButton = New GridColumn("GRID_EDITBUTTON", ColumnType.Button, ">>", 29, PinnedColumnPosition.Right, PermissionType.Universal, True)
        Using grid As New Grid("Grid", GetType(Opening_Columns), "ITEMID", PermissionType.Universal)
            grid.RefreshGrid(Table(), Nothing)
            grid.ControlPermissions.ApplyPermissionType()
            ' Where a double-click opens the row, only a column declared editable takes typing.
            Assert.True(View(grid).Columns("DAYS").ReadOnly)
            Assert.False(View(grid).Columns("ITEMNAME").ReadOnly)
        End Using
    End Sub

    <Fact>
    Public Sub CheckBox_TickTakesItsValueAtOnce()
        Using grid = ListGrid()
            Dim v = View(grid)
            Dim changed As GridRow = Nothing
            AddHandler grid.GridChanged, Sub(s, r) changed = r
            ' A click on one row's "Selected?" box: the cell in edit, its box ticked, its content clicked.
            Dim cell = v.Rows(1).Cells("ISACTIVE")
            v.CurrentCell = cell
            v.BeginEdit(False)
            CType(cell, IDataGridViewEditingCell).EditingCellFormattedValue = True
            GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                Invoke(v, {New DataGridViewCellEventArgs(cell.ColumnIndex, 1)})
            Assert.True(CBool(grid.Data.Rows(1)("ISACTIVE")))
            Assert.Equal(2, changed.Value(List_Columns.ItemID))
        End Using
    End Sub

    ' A fee as Standard Fees shows it.
    Private Structure Number_Columns
        Public Shared Property ItemID As GridColumn
        Public Shared Property Fee As GridColumn
    End Structure

    <Fact>
    Public Sub NumberCell_ShownWithThousands_IsLeftAsItStandsAndTakesTyping()
        Number_Columns.ItemID = New GridColumn("ITEMID", ColumnType.Key)
        Number_Columns.Fee = New GridColumn("FEE", ColumnType.Numeric, "Fee", 90, PinnedColumnPosition.None, PermissionType.Editable, format:="n2")
        Dim data As New DataTable
        data.Columns.Add("ITEMID", GetType(Integer))
        data.Columns.Add("FEE", GetType(Decimal))
        data.Rows.Add(1, 1250.5D)
        Using grid As New Grid("Grid", GetType(Number_Columns), "ITEMID", PermissionType.Editable)
            grid.RefreshGrid(data, Nothing)
            grid.ControlPermissions.ApplyPermissionType()
            Dim v = View(grid)
            For Each typed In {Nothing, "2,000.25"}
                v.CurrentCell = v.Rows(0).Cells("FEE")
                v.BeginEdit(True)
                If typed IsNot Nothing Then v.EditingControl.Text = typed
                Assert.True(v.EndEdit())
                Assert.False(v.IsCurrentCellInEditMode)
            Next
            Assert.Equal(2000.25D, data.Rows(0)("FEE"))
        End Using
    End Sub

    <Fact>
    Public Sub LinkAndDropDownColumns_AreButtons()
        Using grid = ListGrid()
            Dim clicked As String = Nothing
            AddHandler grid.ButtonClick, Sub(s, name, row) clicked = name
            ' Projects At Risk's ">>" link: a button raising its name.
            Dim link = View(grid).Columns("GRID_OPENBUTTON")
            Assert.IsType(Of DataGridViewButtonColumn)(link)
            GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                Invoke(View(grid), {New DataGridViewCellEventArgs(link.Index, 0)})
            Assert.Equal("GRID_OPENBUTTON", clicked)
            ' Team Leave's "Related Actions >>", a DropDown given menu items: a drop-down button.
            Assert.Equal(ColumnType.DropDownButton, List_Columns.Actions.ColumnType)
            Assert.IsType(Of DataGridViewButtonColumn)(View(grid).Columns("GridDropdownButton"))
        End Using
    End Sub

    <Fact>
    Public Sub NewRowLine_TakesNoValue()
        Using grid = ListGrid()
            grid.IsInsertable = True
            Dim v = View(grid)
            ' A screen's GridChanged writes its row's state into CurrentRow, which after a delete
            ' can be the new-row line (Extension Types' X): nothing is written and nothing fails.
            Dim line = CType(Activator.CreateInstance(GetType(GridRow), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing,
                                                      {grid, v.Rows(v.NewRowIndex)}, Nothing), GridRow)
            line.Value(List_Columns.IsActive) = True
            Assert.Equal(2, grid.Data.Rows.Count)
        End Using
    End Sub

End Class
